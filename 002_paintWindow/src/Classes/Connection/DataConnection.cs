using System;
using System.Data;
using System.Data.SQLite;
using System.Globalization;
using System.IO;
using System.Reflection;
using paintWindow.Logs;

namespace paintWindow.Classes.Connection
{
    /// <summary>
    /// The program's SQLite file, ixlania.sqlite in the program's folder (Updateversions backs up
    /// the same path). A missing file is created from Schema.
    /// </summary>
    public class DataConnection
    {
        #region Variables
        static readonly string DatabasePath = AppDomain.CurrentDomain.BaseDirectory + "ixlania.sqlite";

        // Dates are stored as text in the format the callers write them, and the days as numbers.
        const string Schema =
            "CREATE TABLE Trial (MacId TEXT, ActivationDate TEXT, ExpiryDate TEXT, Days INTEGER);" +
            "CREATE TABLE Full (MacId TEXT, ActivationDate TEXT, ExpiryDate TEXT, Days INTEGER);" +
            "CREATE TABLE setting (Softversion REAL);" +
            "CREATE TABLE HashedFiles (FileHash TEXT);" +
            "CREATE TABLE ScanHistory (FileName TEXT, FilePath TEXT, ScanDate TEXT, FileHash TEXT, Status TEXT);" +
            "CREATE TABLE CompletedScanResults (ScanType TEXT, ScanDate TEXT, ScanResult TEXT);" +
            "CREATE TABLE ScanDetails (ScanDate TEXT, ScanType TEXT, TimeElapsed TEXT, ItemsScanned TEXT, ThreatsDetected TEXT, ThreatsNeutralised TEXT, TotalDataScanned INTEGER);" +
            "INSERT INTO setting (Softversion) VALUES (@Softversion);";
        #endregion Variables

        #region Methods
        // Opens the file, creating it with the schema and the installed version when missing.
        SQLiteConnection Open()
        {
            bool create = !File.Exists(DatabasePath);
            SQLiteConnection connection = new SQLiteConnection("Data Source=" + DatabasePath);
            connection.Open();
            if (create)
            {
                Version version = Assembly.GetExecutingAssembly().GetName().Version;
                using (SQLiteTransaction transaction = connection.BeginTransaction())
                using (SQLiteCommand command = new SQLiteCommand(Schema, connection, transaction))
                {
                    command.Parameters.AddWithValue("@Softversion", double.Parse(version.Major + "." + version.Minor, CultureInfo.InvariantCulture));
                    command.ExecuteNonQuery();
                    transaction.Commit();
                }
            }
            return connection;
        }

        //Returns a reader; closing it (or the caller dropping it) closes the connection
        public SQLiteDataReader SelectQuery(string strQuery)
        {
            SQLiteConnection connection = null;
            try
            {
                connection = Open();
                using (SQLiteCommand command = new SQLiteCommand(strQuery, connection))
                {
                    return command.ExecuteReader(CommandBehavior.CloseConnection);
                }
            }
            catch (Exception ex)
            {
                if (connection != null) connection.Close();
                ErrorLog.CreateLogFile("DataConnection-SelectQuery" + ex.Message);
                return null;
            }
        }

        //Returns the first column of the first row of a count query
        public int SelectQueryCount(string strQuery)
        {
            try
            {
                using (SQLiteConnection connection = Open())
                using (SQLiteCommand command = new SQLiteCommand(strQuery, connection))
                {
                    return Convert.ToInt32(command.ExecuteScalar());
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("DataConnection-SelectQueryCount" + ex.Message);
                return 0;
            }
        }

        public bool InsertQuery(string strQuery)
        {
            return Execute(strQuery, "DataConnection-InsertQuery");
        }

        public bool UpdateQuery(string strQuery)
        {
            return Execute(strQuery, "DataConnection-UpdateQuery");
        }

        public bool DeleteQuery(string strQuery)
        {
            return Execute(strQuery, "DataConnection-DeleteQuery");
        }

        // True when the statement ran; the row count is not checked.
        bool Execute(string strQuery, string strSource)
        {
            try
            {
                using (SQLiteConnection connection = Open())
                using (SQLiteCommand command = new SQLiteCommand(strQuery, connection))
                {
                    command.ExecuteNonQuery();
                    return true;
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile(strSource + ex.Message);
                return false;
            }
        }
        #endregion Methods
    }
}

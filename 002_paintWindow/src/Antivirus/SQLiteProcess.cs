/*
 * Puts the application's SQLite work behind named operations. It covers licence rows for the trial
 * and full versions, scan history and quarantine status, completed scan results, and a table of
 * file hashes. Most methods format a template from Queries with their arguments and pass it to a
 * DataConnection to select, count, insert, update or delete; readers go back to the caller to
 * consume. InsertIntoTrial, InserIntoFull, InsertScanHistory and InsertHashedFiles count matching
 * rows first and insert only on zero. This keeps one licence row per table and one row per file or
 * hash. Text bound for the history, quarantine and hash queries passes through EscapeSql first.
 */
using System;
using System.Data.SQLite;
using paintWindow.ApplicationRequirement;
using paintWindow.Classes.Connection;
using paintWindow.Properties;

namespace paintWindow.Antivirus
{
    public class SQLiteProcess
    {
        #region Variables
        /// <summary>
        /// One DataConnection serves every query this instance runs.
        /// </summary>
        DataConnection _DataConnection = new DataConnection();
        InternetConnectionAndWebRequest Internet_WebRequest = new InternetConnectionAndWebRequest();
        #endregion Variables

        #region Methods Trail

        //Insert Into Trail table
        public void InsertIntoTrial()
        {
            try
            {
                int totalCount = _DataConnection.SelectQueryCount(Queries.TrialColumnCount);
                // A count of zero means first run. Once a row exists, later calls leave it alone,
                // so the trial start date is never reset here.
                if (totalCount == 0)
                {
                    // The row holds the MAC address, the current time, an expiry seven days later
                    // and the day count 7. Both dates use the current culture's ToString format.
                    string strQuery = string.Format(Queries.TrailInsert, Internet_WebRequest.GetMacAddress(), DateTime.Now.ToString(), DateTime.Now.AddDays(7).ToString(), 7);
                    _DataConnection.InsertQuery(strQuery);
                }
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-InsertIntoTrial" + ex.Message);
            }
        }
        //Select From Trial table
        public SQLiteDataReader SelectFromTrial()
        {
            return _DataConnection.SelectQuery(Queries.TrialSelect);
        }
        //Update Trial table
        public void UpdateTrial(string strMacId, string strActivationDate, string strExpiryDate, int days)
        {
            try
            {
                // Replaces the licence row's values with the ones given; UpdateDatabase is the
                // caller that works out the dates.
                _DataConnection.UpdateQuery(string.Format(Queries.TrialUpdate, strMacId, strActivationDate, strExpiryDate, days));
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-UpdateTrial" + ex.Message);
            }
        }
        #endregion Methods Trail

        #region Methods Full
        //Insert Into Full table
        public void InserIntoFull()
        {
            try
            {
                int totalCount = _DataConnection.SelectQueryCount(Queries.FullColumnCount);
                if (totalCount == 0)
                {
                    // Same as the trial insert, but with a 365-day expiry and day count.
                    string strQuery = string.Format(Queries.FullInsert, Internet_WebRequest.GetMacAddress(), DateTime.Now.ToString(), DateTime.Now.AddDays(365).ToString(), 365);
                    _DataConnection.InsertQuery(strQuery);
                }
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-InserIntoFull" + ex.Message);
            }

        }
        //Select From Full table
        public SQLiteDataReader SelectFromFull()
        {
            return _DataConnection.SelectQuery(Queries.FullSelect);
        }
        //Update Full table
        public void UpdateFull(string strMacId, string strActivationDate, string strExpiryDate, int days)
        {
            try
            {
                _DataConnection.UpdateQuery(string.Format(Queries.FullUpdate, strMacId, strActivationDate, strExpiryDate, days));
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-UpdateFull" + ex.Message);
            }

        }
        //Select From Settings table
        public SQLiteDataReader Selectsetting1()
        {
            return _DataConnection.SelectQuery(Queries.Settingselect1);
        }
        #endregion Methods Full
        //Antivirus

        #region ScanHistory
        //Insert Into Scan History
        public void InsertScanHistory(string strFileName, string strFilePath, string strFileHashName)
        {
            try
            {
                // A file counts as already recorded when both its name and its path match, so the
                // same name in another folder gets its own row.
                int ssqlCount = _DataConnection.SelectQueryCount(string.Format(Queries.ScanHistoryCount, EscapeSql(strFileName), EscapeSql(strFilePath)));
                if (ssqlCount == 0)
                {
                    // The sortable yyyy-MM-dd HH:mm:ss stamp matches the cutoff format in
                    // QuarantineValiditySelect, so the two compare in time order as text.
                    string strInsert = string.Format(Queries.ScanHistoryInsert, EscapeSql(strFileName), EscapeSql(strFilePath), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), EscapeSql(strFileHashName));
                    _DataConnection.InsertQuery(strInsert);
                }
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-InsertScanHistory" + ex.Message);
            }
        }
        //Scan Result Details
        public void InsertIntoScanResultDetails(string strScanType, string strScanDate, string strScanResult, string strTimeElapsed, string strItemScanned, string strThreatsDetected, string strThreatsNeutralised, long strTotalDataScanned)
        {
            try
            {
                string insert = string.Format(Queries.ScanResultInsert, strScanType, strScanDate, strScanResult);
                // The details row is written only when the summary insert reports success. Both
                // rows carry the same scan date and type.
                if (_DataConnection.InsertQuery(insert))
                {
                    string InsertString = string.Format(Queries.ScanDetailsInsert, strScanDate, strScanType, strTimeElapsed, strItemScanned, strThreatsDetected, strThreatsNeutralised, strTotalDataScanned);
                    _DataConnection.InsertQuery(InsertString);
                }
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-InsertIntoScanResultDetails" + ex.Message);
            }
        }

        //Get Scan History
        public SQLiteDataReader GetScanHistory()
        {
            String strSelect = string.Empty;
            try
            {
                // If reading the setting throws, strSelect stays empty and that empty string is
                // still passed to SelectQuery below.
                if (Settings.Default.AntAllowFullHistory)
                    strSelect = Queries.ScanHistoryFull.ToString();
                else
                    strSelect = Queries.ScanHistoryPartial.ToString();
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-GetScanHistory" + ex.Message);
            }
            return _DataConnection.SelectQuery(strSelect);
        }
        //Get Scan Result 
        public SQLiteDataReader GetScanResult()
        {
            return _DataConnection.SelectQuery(Queries.ScanResultSelect.ToString());
        }
        //Get Scan Result Row Count
        public int GetResultsRowCount()
        {
            string strQuery = string.Empty;
            // This count uses an inline query on CompletedScanResults rather than a template from
            // Queries.
            strQuery = "Select count(*) From CompletedScanResults";
            int count = _DataConnection.SelectQueryCount(strQuery);
            return count;
        }
        //Get Scan Result Descriprion
        public SQLiteDataReader DisplayScanResult(int rowid)
        {
            // The integer overload needs no escaping because an int formats only as digits and a
            // sign.
            return _DataConnection.SelectQuery(String.Format(Queries.ScanDetailsDescription, rowid));
        }
        //Get Scan Result String
        public SQLiteDataReader DisplayScanResult(string rowid)
        {
            return _DataConnection.SelectQuery(String.Format(Queries.ScanResultString, EscapeSql(rowid)));
        }
        //Select File that has to be restored
        public SQLiteDataReader SelectFilesRestore(string strFileName)
        {
            return _DataConnection.SelectQuery(string.Format(Queries.ScanHistoryRestoreSelect, EscapeSql(strFileName)));
        }
        //Restore Selected File
        public bool RestoreFilesUpdate(string strFileName, string strFilePath)
        {
            // Restore, removal and deletion all key on the pair of file name and path, matching
            // how InsertScanHistory records files.
            return _DataConnection.UpdateQuery(string.Format(Queries.ScanHistoryRestoreUpdate, EscapeSql(strFileName), EscapeSql(strFilePath)));
        }
        //Select File that has to be Removed
        public SQLiteDataReader ScanHistoryRemoveSelect(string strFileName)
        {
            return _DataConnection.SelectQuery(string.Format(Queries.ScanHistoryRemoveSelect, EscapeSql(strFileName)));
        }
        //Test For Files Within The Select Escription
        public int ScanHistoryRemoveSelectCount(string strFileName)
        {
            return _DataConnection.SelectQueryCount(string.Format(Queries.ScanHistoryRemoveSelectCount, EscapeSql(strFileName)));
        }
        //Test For Files Within The Remove Select Description
        public int ScanHistoryRemoveFilePathCount(string strFileName, string strFilePath)
        {
            return _DataConnection.SelectQueryCount(string.Format(Queries.ScanHistoryRemoveFilePathCount, EscapeSql(strFileName), EscapeSql(strFilePath)));
        }
        //Update Removal Status in DataBase
        public bool ScanHistoryRemoveUpdate(string strFileName, string strFilePath)
        {
            return _DataConnection.UpdateQuery(string.Format(Queries.ScanHistoryRemoveUpdate, EscapeSql(strFileName), EscapeSql(strFilePath)));
        }
        //Get Hash value with Path
        public SQLiteDataReader ScanHistoryGetFileHashValue(string strFileName, string strFilePath)
        {
            return _DataConnection.SelectQuery(string.Format(Queries.ScanHistoryGetFileHashValue, EscapeSql(strFileName), EscapeSql(strFilePath)));
        }
        //Delete From Database
        public bool ScanHistoryRemoveDelete(string strFileName, string strFilePath)
        {
            return _DataConnection.DeleteQuery(string.Format(Queries.ScanHistoryRemoveDelete, EscapeSql(strFileName), EscapeSql(strFilePath)));
        }
        //Remove All From DataBase
        public SQLiteDataReader ScanHistoryRemoveAll()
        {
            // The effect depends entirely on the ScanHistoryRemoveAll query text, since it runs
            // through SelectQuery and the reader is returned.
            return _DataConnection.SelectQuery(Queries.ScanHistoryRemoveAll);
        }
        #endregion ScanHistory
        //ValidityRemoval

        #region ValidityRemoval
        public SQLiteDataReader QuarantineValiditySelect()
        {
            string strCurrentDate = string.Empty;
            // The cutoff is 30 days before now, formatted like the scan-history timestamps.
            strCurrentDate = DateTime.Now.AddDays(-30).ToString("yyyy-MM-dd HH:mm:ss");
            return _DataConnection.SelectQuery(string.Format(Queries.QuarantineValiditySelect, strCurrentDate));
        }
        //Update Removal Status in DataBase
        public bool QuarantineValidityUpdate(string strFileName, string strFilePath)
        {
            return _DataConnection.UpdateQuery(string.Format(Queries.QuarantineValidityUpdate, EscapeSql(strFileName), EscapeSql(strFilePath)));
        }
        #endregion ValidityRemoval
        //Hash
        #region HashValidation

        //Insert Into Hash Table if Not Exists
        public void InsertHashedFiles(string strFileHash)
        {
            try
            {
                // Counting before inserting keeps each hash in the table at most once.
                int count = _DataConnection.SelectQueryCount(string.Format(Queries.HashSelect, EscapeSql(strFileHash)));
                if (count == 0)
                {
                    _DataConnection.InsertQuery(string.Format(Queries.HashInsert, EscapeSql(strFileHash)));
                }
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-InsertHashedFiles" + ex.Message);
            }

        }
        //Select Count from Hash Table
        public int SelectCountHash(string strFileHash)
        {
            return _DataConnection.SelectQueryCount(string.Format(Queries.HashSelect, EscapeSql(strFileHash)));
        }

        public void DeleteHash()
        {
            try
            {
                // Clears every row of HashedFiles, with no condition.
                _DataConnection.DeleteQuery("Delete from HashedFiles");
            }
            catch (Exception ex)
            {

                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-DeleteHash" + ex.Message);
            }

        }
        #endregion HashValidation

        #region Newly Added
        //Used To Update Validity Period in Database
        public void UpdateDatabase(int days, String macid, bool value)
        {
            try
            {
                //update new validity period
                String fromDate, validDate;
                // True means the trial table. The stored start is set back so that start plus the
                // licence length equals the new expiry. With days 3, the start is now minus 4 days
                // and the expiry is now plus 3.
                if (value)
                {
                    fromDate = DateTime.Now.AddDays(days - 7).ToString();
                    validDate = DateTime.Now.AddDays(days).ToString();
                    UpdateTrial(macid, fromDate, validDate, days);
                }
                else
                {
                    // For the full version with days 200, the start is now minus 165 days and the
                    // expiry is now plus 200.
                    fromDate = DateTime.Now.AddDays(days - 365).ToString();
                    validDate = DateTime.Now.AddDays(days).ToString();
                    UpdateFull(macid, fromDate, validDate, days);
                }
            }
            catch (Exception ex)
            {
                paintWindow.Logs.ErrorLog.CreateLogFile("SQLiteProcess-UpdateDatabase" + ex.Message); ;
            }
        }
        #endregion Newly Added

        //Escape single quotes for values placed in queries
        private static string EscapeSql(string value)
        {
            // Doubling each single quote lets a value sit inside a '...' literal in a template.
            // For example, O'Brien becomes O''Brien, and a null is passed through unchanged.
            return value == null ? value : value.Replace("'", "''");
        }
    }
}

using System;
using System.IO;

namespace paintWindow.Logs
{
    public static class ErrorLog
    {
        /// <summary>
        /// Appends a dated line to ErrorLog.txt in the program's folder, next to its database.
        /// Callers log from catch blocks, so a failed write is dropped.
        /// </summary>
        public static void CreateLogFile(string message)
        {
            try
            {
                File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + message + Environment.NewLine);
            }
            catch { }
        }
    }
}

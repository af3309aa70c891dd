namespace paintWindow.Classes.Connection
{
    /// <summary>
    /// SQL for SQLiteProcess and ApplicationActivation. Placeholders follow the order in which
    /// the callers pass values to string.Format; text values are quoted as '{0}'.
    /// </summary>
    public static class Queries
    {
        // Trial and Full: one row each. The select is read as [0], [1] (dates) and [2] (days).
        public const string TrialColumnCount = "SELECT COUNT(*) FROM Trial";
        public const string TrailInsert = "INSERT INTO Trial (MacId, ActivationDate, ExpiryDate, Days) VALUES ('{0}', '{1}', '{2}', {3})";
        public const string TrialSelect = "SELECT ActivationDate, ExpiryDate, Days FROM Trial";
        public const string TrialUpdate = "UPDATE Trial SET MacId = '{0}', ActivationDate = '{1}', ExpiryDate = '{2}', Days = {3}";
        public const string FullColumnCount = "SELECT COUNT(*) FROM Full";
        public const string FullInsert = "INSERT INTO Full (MacId, ActivationDate, ExpiryDate, Days) VALUES ('{0}', '{1}', '{2}', {3})";
        // ReturnFullVersionReaminingDays counts the days from now up to the date at [0], so the
        // expiry date comes first.
        public const string FullSelect = "SELECT ExpiryDate, ActivationDate, Days FROM Full";
        public const string FullUpdate = "UPDATE Full SET MacId = '{0}', ActivationDate = '{1}', ExpiryDate = '{2}', Days = {3}";
        public const string Settingselect1 = "SELECT Softversion FROM setting";

        // Scan history: a file stays 'Quarantined' until it is restored or removed.
        public const string ScanHistoryCount = "SELECT COUNT(*) FROM ScanHistory WHERE FileName = '{0}' AND FilePath = '{1}'";
        public const string ScanHistoryInsert = "INSERT INTO ScanHistory (FileName, FilePath, ScanDate, FileHash, Status) VALUES ('{0}', '{1}', '{2}', '{3}', 'Quarantined')";
        public const string ScanHistoryFull = "SELECT FileName, FilePath, ScanDate, Status FROM ScanHistory ORDER BY ScanDate DESC";
        public const string ScanHistoryPartial = "SELECT FileName, FilePath, ScanDate, Status FROM ScanHistory WHERE Status = 'Quarantined' ORDER BY ScanDate DESC";
        public const string ScanHistoryRestoreSelect = "SELECT FileName, FilePath, FileHash FROM ScanHistory WHERE FileName = '{0}' AND Status = 'Quarantined'";
        public const string ScanHistoryRestoreUpdate = "UPDATE ScanHistory SET Status = 'Restored' WHERE FileName = '{0}' AND FilePath = '{1}'";
        public const string ScanHistoryRemoveSelect = "SELECT FileName, FilePath, FileHash FROM ScanHistory WHERE FileName = '{0}'";
        public const string ScanHistoryRemoveSelectCount = "SELECT COUNT(*) FROM ScanHistory WHERE FileName = '{0}'";
        public const string ScanHistoryRemoveFilePathCount = "SELECT COUNT(*) FROM ScanHistory WHERE FileName = '{0}' AND FilePath = '{1}'";
        public const string ScanHistoryRemoveUpdate = "UPDATE ScanHistory SET Status = 'Removed' WHERE FileName = '{0}' AND FilePath = '{1}'";
        public const string ScanHistoryGetFileHashValue = "SELECT FileHash FROM ScanHistory WHERE FileName = '{0}' AND FilePath = '{1}'";
        public const string ScanHistoryRemoveDelete = "DELETE FROM ScanHistory WHERE FileName = '{0}' AND FilePath = '{1}'";
        public const string ScanHistoryRemoveAll = "SELECT FileName, FilePath FROM ScanHistory WHERE Status = 'Quarantined'";

        // Quarantine: files held longer than the cutoff date are marked removed.
        public const string QuarantineValiditySelect = "SELECT FileName, FilePath FROM ScanHistory WHERE Status = 'Quarantined' AND ScanDate < '{0}'";
        public const string QuarantineValidityUpdate = "UPDATE ScanHistory SET Status = 'Removed' WHERE FileName = '{0}' AND FilePath = '{1}'";

        // Completed scans and their details, joined by ScanDate.
        public const string ScanResultInsert = "INSERT INTO CompletedScanResults (ScanType, ScanDate, ScanResult) VALUES ('{0}', '{1}', '{2}')";
        public const string ScanDetailsInsert = "INSERT INTO ScanDetails (ScanDate, ScanType, TimeElapsed, ItemsScanned, ThreatsDetected, ThreatsNeutralised, TotalDataScanned) VALUES ('{0}', '{1}', '{2}', '{3}', '{4}', '{5}', {6})";
        public const string ScanResultSelect = "SELECT rowid, ScanType, ScanDate, ScanResult FROM CompletedScanResults ORDER BY rowid DESC";
        public const string ScanDetailsDescription = "SELECT ScanDate, ScanType, TimeElapsed, ItemsScanned, ThreatsDetected, ThreatsNeutralised, TotalDataScanned FROM ScanDetails WHERE rowid = {0}";
        public const string ScanResultString = "SELECT ScanDate, ScanType, TimeElapsed, ItemsScanned, ThreatsDetected, ThreatsNeutralised, TotalDataScanned FROM ScanDetails WHERE ScanDate = '{0}'";

        // Hashes: one row per hash; HashSelect is a count (SelectQueryCount).
        public const string HashSelect = "SELECT COUNT(*) FROM HashedFiles WHERE FileHash = '{0}'";
        public const string HashInsert = "INSERT INTO HashedFiles (FileHash) VALUES ('{0}')";
    }
}

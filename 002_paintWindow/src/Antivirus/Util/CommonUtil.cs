/*
 * Provides helper routines for the scanner. They test file names for executable and compressed
 * extensions, find the folders of the program and its data, and fill caller-supplied lists with
 * path fragments and folders. The regexes run on lower-cased names, and the entries added to the
 * lists are lower case. isSupported and isWindowsXP compare the name from OSInfo with fixed
 * strings.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Management;
using paintWindow.Classes;

namespace paintWindow.Antivirus.Util
{
    public class CommonUtil
    {
        public string LogFilePath = string.Empty;
        public string ProductName = string.Empty;
        #region constructor
        public CommonUtil() { }
        #endregion constructor
        #region constant
        /// <summary>
        /// Each "?" makes the letter before it optional, and "$" anchors at the end. So ".js" and
        /// ".j" match, and ".htm" and ".ht" match, but ".html" does not. "\.exe\$?$" accepts ".exe"
        /// and ".exe$".
        /// </summary>
        private const string EXECUTABLES = "\\.js?$|\\.msi?$|\\.htm?$|\\.xbs?$|\\.php?$|\\.bat?$|\\.dat?$|\\.eml?$|\\.exe\\$?$";
        /// <summary>
        /// Matches names ending in ".zip" or ".zi", and ".rar" or ".rar$".
        /// </summary>
        private const string COMPRESSED = "\\.zip?$|\\.rar\\$?$";
        #endregion constant

        #region Method

        #region isExecutable
        public bool isExecutable(string fName)
        {
            // Lower-casing first makes the test case-insensitive, so "Setup.EXE" matches.
            return Regex.IsMatch(fName.ToLower(), EXECUTABLES);
        }
        #endregion isExecutable

        #region isCompressed
        public bool isCompressed(string fName)
        {
            return Regex.IsMatch(fName.ToLower(), COMPRESSED);
        }
        #endregion isCompressed

        #region AssemblyPath
        /// <summary>
        /// Gets Application Base folder path
        /// </summary>
        /// <returns></returns>
        public static string AssemblyPath()
        {
            string path = Assembly.GetExecutingAssembly().Location;
            // Cuts the file name off the assembly location, leaving its folder: C:\App\tool.exe
            // becomes C:\App.
            path = path.Substring(0, path.LastIndexOf("\\"));
            return path;
        }

        #endregion AssemblyPath

        #region GetCommonAppDataPath
        /// <summary>
        /// Gets Common AppData folder path
        /// </summary>
        /// <returns></returns>
        public string GetCommonAppDataPath()
        {
            string path = Application.CommonAppDataPath;
            // CommonAppDataPath ends in a version folder. Dropping the last segment gives the
            // company\product folder, which is created if it is missing.
            path = path.Substring(0, path.LastIndexOf("\\"));

            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            return path;
        }
        #endregion GetCommonAppDataPath

        #region GetUserAppDataPath
        /// <summary>
        /// Gets User AppData Folder path
        /// </summary>
        /// <returns></returns>
        public string GetUserAppDataPath()
        {
            string path = Application.UserAppDataPath;

            // Like GetCommonAppDataPath, drops the version segment so the folder stays the same
            // across versions, and creates it if needed.
            path = path.Substring(0, path.LastIndexOf("\\"));

            if (!Directory.Exists(path))
            {
                Directory.CreateDirectory(path);
            }
            return path;
        }
        #endregion GetUserAppDataPath

        #region IgnoreFileList
        /// <summary>
        /// Appends to the list without clearing it, so calling it twice adds duplicates. The
        /// %windir% entry is kept as literal text, not expanded.
        /// </summary>
        public void IgnoreFileList(ref List<string> ignoreList)
        {
            ignoreList.Add("outlook");
            ignoreList.Add("microsoft office");
            ignoreList.Add(@"\application data\microsoft");
            ignoreList.Add("microsoft.net");
            ignoreList.Add(@"net\framework");
            ignoreList.Add(@"%windir%\tracing");
            ignoreList.Add("mcafee");
            ignoreList.Add("symantec");
            ignoreList.Add("navw32");
            ignoreList.Add("navw64");
            ignoreList.Add("msocache");
            ignoreList.Add(";");
            ignoreList.Add("?");
            ignoreList.Add("*");
            ignoreList.Add(@"a:\");
            ignoreList.Add(@"b:\");
            ignoreList.Add(@"\tracing");
        }
        #endregion IgnoreFileList

        #region GetSystemFolders
        /// <summary>
        /// Get Windows system folders path
        /// </summary>
        /// <param name="folderList"></param>
        public void GetSystemFolders(ref List<string> folderList)
        {
            ManagementObjectCollection.ManagementObjectEnumerator enumerator = null;
            try
            {
                if (folderList == null)
                {
                    folderList = new List<string>();
                }
                string machineName = System.Environment.MachineName;

                // Restricting the query to the machine name as domain selects local user accounts;
                // their names go into the list in lower case.
                SelectQuery query = new SelectQuery("Win32_UserAccount", string.Format("domain='{0}'", machineName));
                ManagementScope scope = new ManagementScope(@"\\.\root\cimv2");
                scope.Connect();
                ManagementObjectSearcher searcher = new ManagementObjectSearcher(scope, query);
                ManagementObjectCollection results = searcher.Get();
                enumerator = results.GetEnumerator();
                if (enumerator != null)
                {
                    while (enumerator.MoveNext())
                    {
                        ManagementObject account = (ManagementObject)enumerator.Current;
                        folderList.Add(account["Name"].ToString().ToLower());
                    }
                }
            }
            finally
            {
                if (enumerator != null)
                {
                    enumerator.Dispose();
                }
                folderList.Add(GetUserAppDataPath().ToLower());
                folderList.Add(GetCommonAppDataPath().ToLower());
                folderList.Add(AssemblyPath().ToLower());
                folderList.Add(Win32API.GetShFolderPath(Enums.CSIDL.CSIDL_NETHOOD).ToLower());
                folderList.Add(string.Format("{0}\\{1}", Environment.GetEnvironmentVariable("systemdrive"), "system volume information").ToLower());
            }
        }
        #endregion GetSystemFolders

        #region isSupported
        /// <summary>
        /// Checks supported OS
        /// </summary>
        /// <returns></returns>
        public static bool isSupported()
        {
            string osName = OSInfo.Name;

            // Besides the three named releases, an "unknown" name also counts as supported; any
            // other name returns false.
            if (osName.Equals("Windows 7") || osName.Equals("Windows 8") || osName.Equals("Windows XP") || osName.Equals("unknown"))
                return true;
            return false;
        }
        #endregion isSupported

        #region isWindowsXP
        public static bool isWindowsXP()
        {
            string osName = OSInfo.Name;

            if (osName.Equals("Windows XP"))
                return true;
            return false;
        }
        #endregion isWindowsXP

        #endregion Method
    }
}

using System;

namespace paintWindow.Classes
{
    public static class Win32API
    {
        public static string GetShFolderPath(Enums.CSIDL csidl)
        {
            return Environment.GetFolderPath((Environment.SpecialFolder)csidl);
        }
    }

    public static class Enums
    {
        /// <summary>
        /// Shell folder ids; each equals the Environment.SpecialFolder value.
        /// </summary>
        public enum CSIDL
        {
            CSIDL_NETHOOD = 0x0013
        }
    }

    public static class OSInfo
    {
        /// <summary>
        /// The Windows release name, or "unknown".
        /// </summary>
        public static string Name
        {
            get
            {
                Version v = Environment.OSVersion.Version;
                if (Environment.OSVersion.Platform != PlatformID.Win32NT) return "unknown";
                if (v.Major == 5 && v.Minor >= 1) return "Windows XP";
                if (v.Major == 6 && v.Minor == 0) return "Windows Vista";
                if (v.Major == 6 && v.Minor == 1) return "Windows 7";
                if (v.Major == 6 && v.Minor >= 2) return "Windows 8";
                if (v.Major == 10) return "Windows 10";
                return "unknown";
            }
        }
    }
}

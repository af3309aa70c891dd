using System;
using System.Diagnostics;

namespace paintWindow.ApplicationRequirement
{
    /// <summary>
    /// Opens a URL in the browser, or a file with its program. Mono 6.8's Process.Start(url or
    /// file) finds the desktop's opener but does not run it, so away from Windows this runs
    /// xdg-open itself.
    /// </summary>
    public static class Desktop
    {
        public static void Open(string target)
        {
            if (Environment.OSVersion.Platform == PlatformID.Win32NT) Process.Start(target);
            else Process.Start("xdg-open", "\"" + target + "\"");
        }
    }
}

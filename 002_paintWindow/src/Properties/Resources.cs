using System.Drawing;

namespace paintWindow.Properties
{
    /// <summary>
    /// The forms' images. No art ships with the program, so each one is a blank placeholder.
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Blank
        {
            get { return new Bitmap(1, 1); }
        }

        internal static Bitmap btn_ie_active { get { return Blank; } }
        internal static Bitmap btn_ie_trial_active { get { return Blank; } }
        internal static Bitmap btn_ie_quit_active { get { return Blank; } }
        internal static Bitmap notification_buynow { get { return Blank; } }
        internal static Bitmap notification_close { get { return Blank; } }
        internal static Bitmap new_mini_main { get { return Blank; } }
        internal static Bitmap img_bg { get { return Blank; } }
        internal static Bitmap cancel { get { return Blank; } }
        internal static Bitmap lansatia_logo { get { return Blank; } }
    }
}

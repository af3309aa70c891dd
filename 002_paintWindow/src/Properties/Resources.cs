using System.Drawing;

namespace paintWindow.Properties
{
    /// <summary>
    /// The forms' images. No art ships with the program, so each one is a blank placeholder of one
    /// opaque colour: light for the buttons and the logo, so that each shows where it is, and dark
    /// for the activation window's background, so that its white labels read.
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Blank(Color colour)
        {
            // Big enough that a stretched one stays one colour to its edges.
            var bitmap = new Bitmap(32, 32);
            using (Graphics g = Graphics.FromImage(bitmap)) g.Clear(colour);
            return bitmap;
        }

        internal static Bitmap btn_ie_active { get { return Blank(Color.Gainsboro); } }
        internal static Bitmap btn_ie_trial_active { get { return Blank(Color.Gainsboro); } }
        internal static Bitmap btn_ie_quit_active { get { return Blank(Color.Gainsboro); } }
        internal static Bitmap notification_buynow { get { return Blank(Color.Gainsboro); } }
        internal static Bitmap notification_close { get { return Blank(Color.Gainsboro); } }
        internal static Bitmap new_mini_main { get { return Blank(Color.Gainsboro); } }
        internal static Bitmap img_bg { get { return Blank(Color.DarkSlateGray); } }
        internal static Bitmap cancel { get { return Blank(Color.Gainsboro); } }
        internal static Bitmap lansatia_logo { get { return Blank(Color.Gainsboro); } }
    }
}

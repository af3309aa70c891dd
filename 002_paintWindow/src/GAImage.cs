namespace paintWindow
{
    /// <summary>
    /// The size chosen on the resize tab.
    /// </summary>
    public class GAImage
    {
        public int GAWidth { get; set; }
        public int GAHeight { get; set; }

        public GAImage(int width, int height)
        {
            GAWidth = width;
            GAHeight = height;
        }
    }

    public class ImageHelper { }

    public class ImageProcess { }

    /// <summary>
    /// The drawing tool in use: None until the text tool is chosen; Text draws the text box's text on the picture.
    /// </summary>
    public enum Item { None, Text }
}

namespace paintWindow.Classes
{
    /// <summary>
    /// Version names formatted into the licence labels.
    /// </summary>
    public static class TextMessages
    {
        public const string Trial = "Trial Version";
        public const string Full = "Full Version";
    }

    /// <summary>
    /// Values of Settings.ActVersionPoint.
    /// </summary>
    public enum ApplicationVersionType
    {
        Trial = 1,
        Full = 2
    }
}

using System.Drawing;
using Xunit;

public class EditorJobTests
{
    [Fact]
    public void OpenShowsThePicture()
    {
        using (var editor = new Editor())
        {
            editor.Open(40, 20);
            Assert.Equal(new Size(40, 20), editor.Picture.Size);
            Assert.Equal(Color.FromArgb(255, 0, 0).ToArgb(), editor.Picture.GetPixel(1, 1).ToArgb());
        }
    }
}

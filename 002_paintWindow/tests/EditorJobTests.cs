using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

/// <summary>Pictures for the tests, opened through the Open button's dialog, and pixel checks.</summary>
public static class Pictures
{
    private static int count;

    /// <summary>A picture whose pixel at (x, y) is color(x, y).</summary>
    public static Bitmap Paint(int width, int height, Func<int, int, Color> color)
    {
        var bitmap = new Bitmap(width, height);
        for (int x = 0; x < width; x++)
            for (int y = 0; y < height; y++) bitmap.SetPixel(x, y, color(x, y));
        return bitmap;
    }

    /// <summary>A picture with one colour in its left half and another in its right half.</summary>
    public static Bitmap Halves(Color left, Color right, int width = 40, int height = 20)
    {
        return Paint(width, height, (x, y) => x < width / 2 ? left : right);
    }

    /// <summary>Puts back the controls an earlier test moved, then writes the picture to a file of its own (a 32-bit PNG, or 24-bit in the format given) and opens it.</summary>
    public static void OpenPicture(this Editor editor, Bitmap picture, ImageFormat format = null)
    {
        editor.Get<ComboBox>("cmbgEdgeDetection").SelectedIndex = -1;
        foreach (string name in new[] { "trcRed", "trcGreen", "trcBlue" }) editor.Get<TrackBar>(name).Value = 255;
        editor.FileToOpen = Path.Combine(Editor.Temp, "picture" + ++count + "." + (format ?? ImageFormat.Png));
        if (format != null) picture.Clone(new Rectangle(Point.Empty, picture.Size), PixelFormat.Format24bppRgb).Save(editor.FileToOpen, format);
        else picture.Save(editor.FileToOpen);
        editor.Click("toolStripButton3");
    }

    public static Color Rgb(int r, int g, int b) { return Color.FromArgb(r, g, b); }

    /// <summary>Each channel (alpha too) within the tolerance.</summary>
    public static void Near(Color expected, Color actual, int tolerance = 0)
    {
        bool near = Math.Abs(expected.A - actual.A) <= tolerance && Math.Abs(expected.R - actual.R) <= tolerance
            && Math.Abs(expected.G - actual.G) <= tolerance && Math.Abs(expected.B - actual.B) <= tolerance;
        Assert.True(near, "expected " + expected + ", got " + actual);
    }

    /// <summary>The control as it shows on the screen.</summary>
    public static Bitmap Shown(Control control)
    {
        control.Refresh();
        var shot = new Bitmap(control.Width, control.Height);
        using (var g = Graphics.FromImage(shot)) g.CopyFromScreen(control.PointToScreen(Point.Empty), Point.Empty, control.Size);
        return shot;
    }
}

/// <summary>Open, rotate, flip, zoom, the view modes, resize and Ctrl+Z undo.</summary>
public class EditorJobTests : IClassFixture<Editor>
{
    private readonly Editor editor;
    private readonly Color red = Color.FromArgb(255, 0, 0), green = Color.FromArgb(0, 255, 0), blue = Color.FromArgb(0, 0, 255);

    public EditorJobTests(Editor editor) { this.editor = editor; }

    private PictureBox Box { get { return editor.Get<PictureBox>("pictureBox1"); } }

    [Fact]
    public void OpenShowsThePicture()
    {
        editor.Open(40, 20);
        Assert.Equal(new Size(40, 20), editor.Picture.Size);
        Assert.Equal(red.ToArgb(), editor.Picture.GetPixel(1, 1).ToArgb());
        Assert.Equal(blue.ToArgb(), editor.Picture.GetPixel(38, 18).ToArgb());
        Assert.True(editor.Get<ToolStrip>("toolStrip8").Enabled);
    }

    // Red on the left, blue on the right, in a 24-bit BMP: turned right, red is on top; turned left, at the bottom.
    [Theory]
    [InlineData("toolStripButton28", true)]
    [InlineData("rotation90ToolStripMenuItem", true)]
    [InlineData("toolStripButton27", false)]
    [InlineData("rotation180ToolStripMenuItem", false)]
    public void RotateTurnsThePictureAQuarter(string control, bool clockwise)
    {
        editor.OpenPicture(Pictures.Halves(red, blue), ImageFormat.Bmp);
        editor.Click(control);
        Assert.Equal(new Size(20, 40), editor.Picture.Size);
        Assert.Equal((clockwise ? red : blue).ToArgb(), editor.Picture.GetPixel(10, 1).ToArgb());
        Assert.Equal((clockwise ? blue : red).ToArgb(), editor.Picture.GetPixel(10, 38).ToArgb());
        editor.Undo();
        Assert.Equal(new Size(40, 20), editor.Picture.Size);
    }

    // Red top left, green bottom left, blue on the right.
    [Theory]
    [InlineData("toolStripButton33", true)]
    [InlineData("flipHorizantalToolStripMenuItem", true)]
    [InlineData("toolStripButton34", false)]
    [InlineData("flipVerticalToolStripMenuItem", false)]
    public void FlipMirrorsThePicture(string control, bool horizontal)
    {
        editor.OpenPicture(Pictures.Paint(40, 20, (x, y) => x >= 20 ? blue : y < 10 ? red : green));
        editor.Click(control);
        Assert.Equal(new Size(40, 20), editor.Picture.Size);
        Assert.Equal(red.ToArgb(), editor.Picture.GetPixel(horizontal ? 39 : 0, horizontal ? 0 : 19).ToArgb());
        Assert.Equal(green.ToArgb(), editor.Picture.GetPixel(horizontal ? 39 : 0, horizontal ? 19 : 0).ToArgb());
        Assert.Equal(blue.ToArgb(), editor.Picture.GetPixel(horizontal ? 0 : 39, 0).ToArgb());
    }

    // Each zoom step grows or shrinks the picture box by 50 pixels a side; the picture stays as it is.
    [Theory]
    [InlineData("toolStripButton29", 50)]
    [InlineData("toolStripButton20", 50)]
    [InlineData("toolStripMenuItem2", 50)]
    [InlineData("toolStripButton30", -50)]
    [InlineData("zoom50ToolStripMenuItem", -50)]
    public void ZoomResizesThePictureBox(string control, int step)
    {
        editor.Open(40, 20);
        Size before = Box.Size;
        editor.Click(control);
        Assert.Equal(new Size(before.Width + step, before.Height + step), Box.Size);
        Assert.Equal(new Size(40, 20), editor.Picture.Size);
    }

    [Fact]
    public void NormalViewShowsThePictureAtItsOwnSize()
    {
        editor.OpenPicture(Pictures.Halves(red, blue), ImageFormat.Jpeg);
        editor.Click("normalToolStripMenuItem");
        Assert.Equal(PictureBoxSizeMode.AutoSize, Box.SizeMode);
        Assert.Equal(new Size(40, 20), Box.Size);
        Pictures.Near(blue, Pictures.Shown(Box).GetPixel(38, 18), 8);
    }

    [Fact]
    public void StretchViewFillsTheBox()
    {
        editor.Open(40, 20);
        editor.Click("stretchToolStripMenuItem");
        Assert.Equal(PictureBoxSizeMode.StretchImage, Box.SizeMode);
        Bitmap shown = Pictures.Shown(Box);
        Pictures.Near(red, shown.GetPixel(Box.Width / 4, 10), 2);
        Pictures.Near(blue, shown.GetPixel(Box.Width * 3 / 4, Box.Height - 10), 2);
    }

    [Fact]
    public void ZoomViewFitsThePictureKeepingItsShape()
    {
        editor.Open(40, 20);
        editor.Click("stretchToolStripMenuItem");
        editor.Click("zoomToolStripMenuItem");
        Assert.Equal(PictureBoxSizeMode.Zoom, Box.SizeMode);
        // 618 x 388 fits a 2:1 picture as 618 x 309, with empty bands above and below.
        Bitmap shown = Pictures.Shown(Box);
        Pictures.Near(red, shown.GetPixel(Box.Width / 4, Box.Height / 2), 2);
        Assert.Equal(Box.BackColor.ToArgb(), shown.GetPixel(Box.Width / 4, 10).ToArgb());
    }

    // Resize: each mode sets the new size, and OK sizes the picture box and the picture that is saved.
    [Theory]
    [InlineData("original", 60, 40)]
    [InlineData("predefined", 314, 235)]
    [InlineData("percentage", 30, 20)]
    [InlineData("custom", 100, 30)]
    public void ResizeModeWithOk(string mode, int width, int height)
    {
        editor.Open(60, 40);
        editor.Click("toolStripButton26");
        Assert.Equal("60 x 40", editor.Get<Label>("OrigImageSizeTxt").Text);
        switch (mode)
        {
            case "original":
                editor.Get<RadioButton>("OrigImgRadioBtn").PerformClick();
                break;
            case "predefined":
                editor.Get<RadioButton>("PreDefinedRadioBtn").PerformClick();
                editor.Get<ComboBox>("PredefinedSizeCombo").SelectedIndex = 4;
                break;
            case "percentage":
                editor.Get<RadioButton>("PercentageRadioBtn").PerformClick();
                editor.Get<NumericUpDown>("PercentageNumUpDown").Value = 90;
                editor.Get<NumericUpDown>("PercentageNumUpDown").Value = 50;
                break;
            case "custom":
                editor.Get<RadioButton>("CustomRadioBtn").PerformClick();
                editor.Get<NumericUpDown>("customWidthNumUpDown").Value = 100;
                editor.Get<NumericUpDown>("CustomHeightUpdown").Value = 30;
                break;
        }
        Application.DoEvents();
        Assert.Equal(width + " x " + height, editor.Get<Label>("NewImageSizeTxt").Text);
        editor.Click("OKBtn");
        Assert.Equal(new Size(width, height), Box.Size);
        Bitmap resized = editor.Get<Bitmap>("newImage");
        Assert.Equal(new Size(width, height), resized.Size);
        Assert.Equal(red.ToArgb(), resized.GetPixel(width / 4, height / 2).ToArgb());
        Assert.Equal(blue.ToArgb(), resized.GetPixel(width * 3 / 4, height / 2).ToArgb());
    }

    [Fact]
    public void CtrlZUndoesTheLastEdit()
    {
        editor.Open(40, 20);
        Bitmap opened = editor.Picture;
        editor.Get<ComboBox>("cmbgEdgeDetection").SelectedIndex = 1;
        Assert.Equal(Color.Black.ToArgb(), editor.Picture.GetPixel(5, 10).ToArgb());
        editor.Undo();
        Assert.Same(opened, editor.Picture);
        Assert.Equal(red.ToArgb(), editor.Picture.GetPixel(5, 10).ToArgb());
    }
}

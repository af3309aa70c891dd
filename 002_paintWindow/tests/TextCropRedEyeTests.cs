/*
 * Drives the paint window through one shared Editor fixture: each test clicks named controls,
 * drags on pictureBox1 at screen points worked out from picture coordinates, and then checks
 * pixels of editor.Picture or the form's "newImage" bitmap. IClassFixture hands the same Editor to
 * every test in the class, so control text and view settings left by one test can still be there
 * in the next.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Xunit;

/// <summary>The jobs joined to the mouse on the picture (text, crop, red eye) and saturation's Apply.</summary>
public class TextCropRedEyeTests : IClassFixture<Editor>
{
    private readonly Editor editor;

    public TextCropRedEyeTests(Editor editor) { this.editor = editor; }

    // pictureBox1 is 618 x 388 in Zoom mode: a 200 x 100 picture shows 3.09 times as large,
    // 618 x 309 with 39.5-point bands above and below.
    private static Point At(int x, int y) { return new Point((int)(x * 3.09 + 1), (int)(39.5 + y * 3.09 + 1)); }

    [Fact]
    public void TextIsDrawnWhereThePictureWasClicked()
    {
        editor.Open(200, 100);
        // Setting all three channels to 255 makes the colour white, and that is the colour White
        // looks for further down.
        editor.Get<TextBox>("textBoxred").Text = editor.Get<TextBox>("textBoxgreen").Text = editor.Get<TextBox>("textBoxblue").Text = "255";
        editor.Click("toolStripButton5");
        editor.Click("buttonColorApply");
        // Mono raises toolStrip6's ItemClicked for a mouse click only, not for PerformClick.
        Rectangle text = editor.Get<ToolStripItem>("toolStripButton6").Bounds;
        // A drag that starts and ends on the same point acts as a click, here 5 points inside the
        // text button.
        editor.Drag("toolStrip6", text.Location + new Size(5, 5), text.Location + new Size(5, 5));
        editor.Get<TextBox>("textBox1").Text = "MM";
        editor.Get<ToolStripComboBox>("toolStripComboBox3").Text = "24";
        editor.Get<ToolStripComboBox>("toolStripComboBox4").Text = "Bold";
        // Clicking the picture at pixel (120, 50) places the text there. toolStripButton7 is
        // clicked next to draw it.
        editor.Drag("pictureBox1", At(120, 50), At(120, 50));
        editor.Click("toolStripButton7");
        // Reports whether any pixel in the 40 x 30 block whose corner is (x0, y0) is pure white.
        // 24-point bold "MM" placed at (120, 50) should reach into that block, while the block at
        // the corner (0, 0) should stay free of white.
        bool White(int x0, int y0)
        {
            for (int x = x0; x < x0 + 40; x++)
                for (int y = y0; y < y0 + 30; y++)
                    if (editor.Picture.GetPixel(x, y).ToArgb() == Color.White.ToArgb()) return true;
            return false;
        }
        Assert.True(White(120, 50));
        Assert.False(White(0, 0));
    }

    [Fact]
    public void CtrlZInTheToolbarTextBoxPutsBackTheTextBefore()
    {
        var box = editor.Get<ToolStripTextBox>("toolStripTextBox2");
        // Read rather than assumed, because the shared fixture may still hold the text an earlier
        // test typed.
        string drawn = editor.Get<TextBox>("textBox1").Text;
        box.Text = "Hello";
        box.Text = "Hello world";
        // Undo on the inner TextBox should remove only the last edit. It should also leave
        // textBox1, the text that gets drawn, as it was before the edits.
        editor.Undo(box.TextBox);
        Assert.Equal("Hello", box.Text);
        Assert.Equal(drawn, editor.Get<TextBox>("textBox1").Text);
    }

    [Fact]
    public void CropCutsThePictureToTheDraggedRectangle()
    {
        editor.Open(200, 100);
        editor.Click("toolStripButton25");
        // Both ends of the drag are inclusive, so pixels 90 to 119 by 20 to 39 give the 30 x 20
        // crop. Crop pixel (9, 0) is picture pixel (99, 20), and crop pixel (10, 19) is picture
        // pixel (100, 39).
        editor.Drag("pictureBox1", At(90, 20), At(119, 39));
        editor.Click("Crop");
        Assert.Equal(new Size(30, 20), editor.Picture.Size);
        Assert.Equal(Color.Red.ToArgb(), editor.Picture.GetPixel(9, 0).ToArgb());
        Assert.Equal(Color.Blue.ToArgb(), editor.Picture.GetPixel(10, 19).ToArgb());
        Assert.Same(editor.Picture, editor.Get<Bitmap>("newImage"));
    }

    [Fact]
    public void RedEyeGreysTheRedPixelsInsideTheDraggedRectangle()
    {
        editor.Open(200, 100);
        editor.Click("redEyeCorrectionbutton");
        // The corners (10, 10) and (19, 19) lie inside the dragged rectangle, while (9, 9) and
        // (20, 20) lie just outside it and should stay red.
        editor.Drag("pictureBox1", At(10, 10), At(19, 19));
        Bitmap picture = editor.Get<Bitmap>("newImage");
        Assert.Equal(Color.FromArgb(85, 85, 85).ToArgb(), picture.GetPixel(10, 10).ToArgb());
        Assert.Equal(Color.FromArgb(85, 85, 85).ToArgb(), picture.GetPixel(19, 19).ToArgb());
        Assert.Equal(Color.Red.ToArgb(), picture.GetPixel(20, 20).ToArgb());
        Assert.Equal(Color.Red.ToArgb(), picture.GetPixel(9, 9).ToArgb());
        Assert.Same(picture, editor.Picture);
        editor.Click("RedEyeRemove");
    }

    [Fact]
    public void SaturationApplyCommitsTheSaturatedPicture()
    {
        editor.Open(200, 100);
        editor.Click("saturationBtn");
        editor.Get<TrackBar>("SaturationSlider").Value = -10;
        editor.Click("SaturationApplyBtn");
        Color grey = editor.Get<Bitmap>("newImage").GetPixel(10, 10);
        // Lowering saturation should leave a grey pixel, one whose three channels are equal.
        Assert.True(grey.R < 200 && grey.R == grey.G && grey.G == grey.B);
    }

    // Stretched, 618 x 388 shows the picture 3.09 times as wide and 3.88 times as high; the normal view shows it as it is.
    [Theory]
    [InlineData("stretchToolStripMenuItem", 3.09, 3.88)]
    [InlineData("normalToolStripMenuItem", 1, 1)]
    public void CropInTheOtherViews(string view, double width, double height)
    {
        editor.Open(200, 100);
        editor.Click(view);
        editor.Click("toolStripButton25");
        // Ceiling rounds each point up to the first screen pixel of the picture pixel it stands
        // for. For example, 90 × 3.09 = 278.1 becomes 279, and 279 / 3.09 = 90.3, so it maps back
        // to 90. Likewise 119 × 3.09 = 367.71 becomes 368, which maps back to 119.1, so 119. In
        // the normal view the factor is 1, so the points are the pixels themselves.
        editor.Drag("pictureBox1", new Point((int)Math.Ceiling(90 * width), (int)Math.Ceiling(20 * height)),
            new Point((int)Math.Ceiling(119 * width), (int)Math.Ceiling(39 * height)));
        editor.Click("Crop");
        Assert.Equal(new Size(30, 20), editor.Picture.Size);
        Assert.Equal(Color.Red.ToArgb(), editor.Picture.GetPixel(9, 0).ToArgb());
        Assert.Equal(Color.Blue.ToArgb(), editor.Picture.GetPixel(10, 19).ToArgb());
    }
}

using System.Drawing;
using System.Windows.Forms;
using Xunit;
using static Pictures;

/// <summary>The effect buttons, the border, the sliders with their Apply buttons and edge detection.</summary>
public class EditorEffectTests : IClassFixture<Editor>
{
    private readonly Editor editor;
    // Most effects are checked on an orange-brown left half and a grey-blue right half.
    private static readonly Color Left = Rgb(200, 100, 50), Right = Rgb(30, 60, 90);

    public EditorEffectTests(Editor editor)
    {
        this.editor = editor;
        editor.Messages.Clear();
        // An effect button's second click only clears its flag, so each test starts with them cleared.
        foreach (string flag in new[] { "isGray", "isInverted", "isGammaSet", "isVintage", "isBlueified", "isAqua", "isSunGlow" }) editor.Set(flag, false);
        editor.OpenPicture(Halves(Left, Right));
    }

    private void Shows(Color left, Color right, int tolerance = 0)
    {
        Near(left, editor.Picture.GetPixel(5, 10), tolerance);
        Near(right, editor.Picture.GetPixel(35, 10), tolerance);
    }

    // Grayscale averages the channels; invert and vintage each take 255 less each channel;
    // gamma inverts, then lifts blue by the gamma 2 curve; blueify keeps only blue; aqua is contrast x4 around 128.
    [Theory]
    [InlineData("grayScale", 116, 116, 116, 60, 60, 60)]
    [InlineData("Invert", 55, 155, 205, 225, 195, 165)]
    [InlineData("Vintage", 55, 155, 205, 225, 195, 165)]
    [InlineData("Gamma", 55, 155, 229, 225, 195, 205)]
    [InlineData("Blueifly", 0, 0, 50, 0, 0, 90)]
    [InlineData("Aqua", 255, 17, 0, 0, 0, 0)]
    public void EffectButtonRepaintsEveryPixel(string button, int r1, int g1, int b1, int r2, int g2, int b2)
    {
        editor.Click(button);
        Shows(Rgb(r1, g1, b1), Rgb(r2, g2, b2));
        Assert.Same(editor.Get<Bitmap>("newImage"), editor.Picture);
        // The effect is made in place; Ctrl+Z puts back the picture shown and the one Save writes.
        editor.Undo();
        Shows(Left, Right);
        Assert.Same(editor.Get<Bitmap>("newImage"), editor.Picture);
    }

    // Auto correction adds 0.1, 0.09 and 0.01 of full to red, green and blue. Its alpha offset
    // of 10 (meant to keep alpha full) overflows in libgdiplus to 245, so alpha is not checked.
    [Fact]
    public void AutoCorrectionLiftsTheChannels()
    {
        editor.Click("autoCorrectionbutton");
        Near(Rgb(225, 123, 53), Color.FromArgb(255, editor.Picture.GetPixel(5, 10)), 2);
        Near(Rgb(55, 83, 93), Color.FromArgb(255, editor.Picture.GetPixel(35, 10)), 2);
    }

    [Fact]
    public void BorderIsDrawnInTheAppliedColour()
    {
        // Before any colour is applied the fields say opaque black.
        editor.Click("toolStripButton32");
        Near(Color.Black, editor.Picture.GetPixel(0, 0));
        editor.OpenPicture(Halves(Left, Right, 80, 60));
        editor.Click("toolStripButton5");
        editor.Get<TextBox>("textBoxred").Text = "0";
        editor.Get<TextBox>("textBoxgreen").Text = "255";
        editor.Get<TextBox>("textBoxblue").Text = "0";
        editor.Click("buttonColorApply");
        Assert.Contains("Color Applied.", editor.Messages);
        Assert.Equal("G: 255", editor.Get<Label>("greenval").Text);
        editor.Click("toolStripButton32");
        // A 20-pixel pen on the picture's edge leaves 10 pixels inside it.
        foreach (Point p in new[] { new Point(0, 0), new Point(9, 30), new Point(40, 9), new Point(79, 59), new Point(70, 50) })
            Near(Rgb(0, 255, 0), editor.Picture.GetPixel(p.X, p.Y));
        Near(Left, editor.Picture.GetPixel(12, 30));
        Near(Right, editor.Picture.GetPixel(67, 30));
        editor.Undo();
        Near(Left, editor.Picture.GetPixel(0, 0));
    }

    [Fact]
    public void BrightnessAddsToEveryChannel()
    {
        editor.Click("BrightnessButton");
        editor.Get<TrackBar>("TrackBarBrightness").Value = 50;
        Shows(Rgb(255, 228, 178), Rgb(158, 188, 218), 1);
        Assert.Equal("50", editor.Get<DomainUpDown>("DomainUpDownBrightness").Text);
        editor.Get<TrackBar>("TrackBarBrightness").Value = 0;
    }

    [Fact]
    public void ColourBalanceScalesAChannel()
    {
        editor.Click("toolStripButton16");
        Assert.Equal("colorBalance", editor.Get<TabControl>("SideTabControl").SelectedTab.Name);
        editor.Get<TrackBar>("trcRed").Value = 128;
        Assert.Equal("128", editor.Get<Label>("lblRedValue").Text);
        Shows(Rgb(100, 100, 50), Rgb(15, 60, 90));
    }

    // Red left, blue right: far from the edge each filter gives a flat colour, at the edge another.
    [Theory]
    [InlineData(0, 255, 0, 0)]
    [InlineData(1, 0, 0, 0)]
    [InlineData(2, 0, 0, 0)]
    [InlineData(3, 255, 255, 255)]
    [InlineData(4, 255, 255, 255)]
    [InlineData(5, 128, 128, 128)]
    [InlineData(6, 96, 96, 96)]
    public void EdgeDetectionEntry(int entry, int r, int g, int b)
    {
        editor.Open(40, 20);
        editor.Click("GaussiaonBar");
        editor.Get<ComboBox>("cmbgEdgeDetection").SelectedIndex = entry;
        Near(Rgb(r, g, b), editor.Picture.GetPixel(5, 10));
        if (entry == 0) Near(Rgb(0, 0, 255), editor.Picture.GetPixel(35, 10));
        else
        {
            Near(Rgb(r, g, b), editor.Picture.GetPixel(35, 10));
            Assert.NotEqual(Rgb(r, g, b).ToArgb(), editor.Picture.GetPixel(19, 10).ToArgb());
        }
    }

    // Each slider previews its effect on the picture; Apply keeps it, so moving the slider back
    // to 0 then shows the applied picture.
    [Theory]
    [InlineData("hueButton", "hueSlider", 120, "applyHueBtn", 50, 200, 100)]
    [InlineData("TempButton", "TemperatureSlider", 40, "tempApplyButton", 240, 100, 10)]
    [InlineData("tintButton", "blueTintScroll", 102, "tintApplyBtn", 200, 100, 132)]
    public void SliderAndApply(string button, string slider, int value, string apply, int r, int g, int b)
    {
        editor.Click(button);
        editor.Get<TrackBar>(slider).Value = value;
        Near(Rgb(r, g, b), editor.Picture.GetPixel(5, 10));
        editor.Click(apply);
        Assert.Contains("Setting Applied.", editor.Messages);
        editor.Get<TrackBar>(slider).Value = 0;
        Near(Rgb(r, g, b), editor.Picture.GetPixel(5, 10));
    }
}

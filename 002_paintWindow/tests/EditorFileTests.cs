/*
 * Checks three file jobs of the editor: Save, which is refused or allowed by the trial's days
 * left; the screenshot button, which writes the whole primary screen with the editor on it; and
 * Print, which must reach the printer picked in the dialog. The program's settings object is read
 * and written by reflection. xUnit makes a new instance for each test, so every test first clears
 * the messages and opens a fresh 40 x 20 picture, red on the left and blue on the right. Dispose
 * then writes back the days count read when that instance was made.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;

/// <summary>Save (by the trial's days left), screenshot and print.</summary>
public class EditorFileTests : IClassFixture<Editor>, IDisposable
{
    private readonly Editor editor;
    // The program's own licence state (Properties.Settings); the tests change only the trial's days.
    private static readonly object Settings = typeof(paintWindow.Form1).Assembly.GetType("paintWindow.Properties.Settings").GetProperty("Default").GetValue(null);
    /// <summary>
    /// Read when the instance is built, before the test body changes the days, so Dispose can
    /// restore the value that the other tests and classes expect.
    /// </summary>
    private readonly int daysAtStart = Setting<int>("ActDaysRemaining");

    public EditorFileTests(Editor editor)
    {
        this.editor = editor;
        editor.Messages.Clear();
        editor.Open(40, 20);
    }

    public void Dispose() { SetDays(daysAtStart); }

    /// <summary>
    /// Looks up a public property by name on the settings object; the cast throws if the stored
    /// type is not T.
    /// </summary>
    private static T Setting<T>(string name) { return (T)Settings.GetType().GetProperty(name).GetValue(Settings); }
    private static void SetDays(int days) { Settings.GetType().GetProperty("ActDaysRemaining").SetValue(Settings, days); }

    private string SaveAs(string name)
    {
        // The Save dialog answers with this path. Callers use the returned path to check whether a
        // file was written.
        editor.FileToSave = Path.Combine(Editor.Temp, name);
        editor.Click("toolStripButton2");
        return editor.FileToSave;
    }

    [Fact]
    public void SaveIsRefusedWithNoDaysLeft()
    {
        Assert.Equal("Trial", Setting<string>("ActVersionType"));
        SetDays(0);
        string file = SaveAs("refused.png");
        // A refused save must show the purchase prompt and leave no file behind.
        Assert.Contains(editor.Messages, m => m.StartsWith("Please Purchase The Full Version of "));
        Assert.False(File.Exists(file));
    }

    [Fact]
    public void SaveWritesTheEditedPictureForATrialWithDaysLeft()
    {
        Assert.Equal("Trial", Setting<string>("ActVersionType"));
        SetDays(5);
        // Rotating before saving proves the edited picture is written, not the file that was
        // opened: 40 x 20 becomes 20 x 40, with red on top and blue at the bottom.
        editor.Click("toolStripButton28");
        string file = SaveAs("saved.png");
        Assert.Empty(editor.Messages);
        using (var saved = new Bitmap(file))
        {
            Assert.Equal(new Size(20, 40), saved.Size);
            Assert.Equal(Color.Red.ToArgb(), saved.GetPixel(10, 1).ToArgb());
            Assert.Equal(Color.Blue.ToArgb(), saved.GetPixel(10, 38).ToArgb());
        }
    }

    [Fact]
    public void ScreenshotSavesTheScreenWithTheEditorOnIt()
    {
        PictureBox box = editor.Get<PictureBox>("pictureBox1");
        // A quarter across and halfway down the box lies in the red left half. It is turned into
        // screen coordinates because the shot covers the whole primary screen.
        Point red = box.PointToScreen(new Point(box.Width / 4, box.Height / 2));
        editor.FileToSave = Path.Combine(Editor.Temp, "screen.png");
        editor.Click("ScreenSot");
        Assert.Contains("Screen Captured", editor.Messages);
        using (var shot = new Bitmap(editor.FileToSave))
        {
            Assert.Equal(Screen.PrimaryScreen.Bounds.Size, shot.Size);
            Assert.Equal(Color.Red.ToArgb(), shot.GetPixel(red.X, red.Y).ToArgb());
        }
    }

    // test.sh makes CUPS's PDF printer the default and adds a second, PDF2, which is chosen in the
    // dialog; cups-pdf writes into ~/PDF of the user who prints.
    [Fact]
    public void PrintMakesAPdfOnThePrinterChosenInTheDialog()
    {
        // Lists the completed jobs of PDF2 only. A change between before and after shows that the
        // job went to the chosen printer, not the default one.
        Func<string> jobs = () => Process.Start(new ProcessStartInfo("lpstat", "-W completed -o PDF2") { RedirectStandardOutput = true, UseShellExecute = false }).StandardOutput.ReadToEnd();
        string jobsBefore = jobs();
        string user = Environment.UserName;
        // The sixth colon-separated field (index 5) of the user's /etc/passwd line is the home
        // folder.
        string home = File.ReadAllLines("/etc/passwd").Select(l => l.Split(':')).First(f => f[0] == user)[5];
        string folder = Path.Combine(home, "PDF");
        Func<string[]> pdfs = () => Directory.Exists(folder) ? Directory.GetFiles(folder, "*.pdf") : new string[0];
        string[] before = pdfs();
        editor.Printer = "PDF2";
        try { editor.Click("toolStripButton22"); }
        finally { editor.Printer = null; }
        var clock = Stopwatch.StartNew();
        string[] made;
        while ((made = pdfs().Except(before).ToArray()).Length == 0 && clock.Elapsed.TotalSeconds < 60) Thread.Sleep(250);
        Assert.Single(made);
        // A page that carries the picture contains an /Image object; a blank page would not.
        Assert.Contains("/Image", File.ReadAllText(made[0]));
        Assert.NotEqual(jobsBefore, jobs());
    }
}

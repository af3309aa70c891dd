/*
 * Tests the online parts of the program: activation, the support, live chat and buy-now pages, the
 * update download and check, and how startup sets the trial from the server or the database.
 * Online gathers what the classes share: the database and settings access, a reflection reader for
 * private fields, a loop that pumps window events until a condition holds, and an offline mode
 * that sends web requests to a closed port. Pages the program opens are recorded as lines in
 * OpenedFile, and Opened reads them back. OnlineJobTests share one editor and reset its messages
 * and that file before each test. OnlineStartTests build a new Editor in each test because the
 * startup itself is under test.
 */
using System;
using System.Data.SQLite;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using paintWindow;
using paintWindow.Antivirus;
using paintWindow.ApplicationRequirement;
using paintWindow.Connection;
using Xunit;

/// <summary>
/// What the online tests share. test.sh runs them with the stand-in for the vendor's hosts (whose licence
/// server refuses, and whose latest version is the database's own 1.0) and its opener first on PATH;
/// offline is a proxy on a closed local port.
/// </summary>
public static class Online
{
    public static readonly string OpenedFile = Path.Combine(Editor.Temp, "opened.txt");
    /// <summary>
    /// BaseDirectory ends with a separator, so plain concatenation gives a path inside the
    /// program's folder.
    /// </summary>
    public static readonly string Database = AppDomain.CurrentDomain.BaseDirectory + "ixlania.sqlite";
    public static readonly SQLiteProcess Data = new SQLiteProcess();
    /// <summary>
    /// Taken from the program's own code, so the trial rows written with UpdateDatabase match the
    /// machine the program checks.
    /// </summary>
    public static readonly string Mac = new InternetConnectionAndWebRequest().GetMacAddress();
    private static readonly object Settings = typeof(Form1).Assembly.GetType("paintWindow.Properties.Settings").GetProperty("Default").GetValue(null);

    /// <summary>
    /// Runs before any member of Online is used. Processes started later inherit the variable and
    /// learn from it where to record what they open.
    /// </summary>
    static Online() { Environment.SetEnvironmentVariable("STANDIN_OPENED", OpenedFile); }

    public static T Setting<T>(string name) { return (T)Settings.GetType().GetProperty(name).GetValue(Settings); }

    public static T Field<T>(object owner, string name)
    {
        // Only private instance fields are searched, which is where the forms keep their controls.
        return (T)owner.GetType().GetField(name, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(owner);
    }

    /// <summary>Clicks Activate, which hides the window and shows the activation form.</summary>
    public static ActivationForm OpenActivation(Editor editor)
    {
        editor.Click("activateBtn");
        Assert.False(editor.Form.Visible);
        // Single throws if no activation form or more than one is open, so each test must close
        // the form it opened.
        return Application.OpenForms.OfType<ActivationForm>().Single();
    }

    public static string[] Opened() { return File.Exists(OpenedFile) ? File.ReadAllLines(OpenedFile) : new string[0]; }

    /// <summary>The reader's first row, as text.</summary>
    public static string[] Row(SQLiteDataReader reader)
    {
        // The using disposes the reader even when the Assert fails, so the database is not left
        // with an open reader.
        using (reader)
        {
            Assert.True(reader.Read());
            return Enumerable.Range(0, reader.FieldCount).Select(i => reader[i].ToString()).ToArray();
        }
    }

    /// <summary>A date the program wrote, within a minute of now plus the days.</summary>
    public static void Near(double days, string date)
    {
        // For example, a trial start the program dated a week ago, checked with days = -7, differs
        // from Now.AddDays(-7) by under a minute and passes.
        Assert.InRange((Convert.ToDateTime(date) - DateTime.Now.AddDays(days)).TotalMinutes, -1, 1);
    }

    /// <summary>Pumps the window's events until done or the seconds are over; whether done.</summary>
    public static bool Within(int seconds, Func<bool> done)
    {
        var clock = Stopwatch.StartNew();
        // DoEvents lets the UI thread run timers and posted callbacks while the loop waits;
        // without it, replies handled on that thread would never arrive.
        while (!done() && clock.Elapsed.TotalSeconds < seconds)
        {
            Application.DoEvents();
            Thread.Sleep(50);
        }
        // done is asked once more, so a condition that turns true right at the deadline still
        // counts.
        return done();
    }

    /// <summary>Runs the action with every web request going to a closed local port.</summary>
    public static void Offline(Action action)
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        // Port 0 makes the system pick a free port; stopping the listener leaves that port closed,
        // so connections to it are refused.
        listener.Stop();
        IWebProxy online = WebRequest.DefaultWebProxy;
        // Every WebRequest that uses the default proxy now fails to connect. The finally puts the
        // previous proxy back even if the action throws.
        WebRequest.DefaultWebProxy = new WebProxy("127.0.0.1", port);
        try { action(); }
        finally { WebRequest.DefaultWebProxy = online; }
    }
}

/// <summary>Activation, support, live chat and buy now, and the licence replies and dates they rest on.</summary>
public class OnlineJobTests : IClassFixture<Editor>
{
    private const string NotValid = "Sorry, the product key that you have entered is not valid. Please try again.";
    private const string NoConnection = "Please Check your internet connection and try again.";
    private readonly Editor editor;

    public OnlineJobTests(Editor editor)
    {
        this.editor = editor;
        editor.Messages.Clear();
        // Cleared so that Opened shows only the pages this test opened.
        File.Delete(Online.OpenedFile);
    }

    private ActivationForm OpenActivation() { return Online.OpenActivation(editor); }

    private void CloseActivation(ActivationForm form)
    {
        form.Close();
        // The Activate button hid the editor; showing it again lets the next OpenActivation check
        // that it is hidden.
        editor.Form.Show();
        Application.DoEvents();
    }

    [Fact]
    public void ActivationChecksTheKeyThenShowsTheServersRefusal()
    {
        string[] names = { "ActVersionType", "ActVersionPoint", "ActProductKey", "ActDaysRemaining", "ActExpiryDate" };
        // Snapshot of the licence settings, which must be unchanged after both rejected keys.
        object[] before = names.Select(Online.Setting<object>).ToArray();
        ActivationForm form = OpenActivation();
        Button activate = Online.Field<Button>(form, "activateFull");
        // This first click has empty boxes and gives the "enter a product key" message.
        activate.PerformClick();
        foreach (string key in new[] { "ABCD-EFG-HIJK-LMNO", "ABCD-EFGH-IJKL-MNOP" })
        {
            // Each key is split on '-' into its four boxes. "EFG" has only three letters and gives
            // NotValid. The well-formed second key goes on to the server, which answers that it is
            // not registered.
            for (int i = 0; i < 4; i++) Online.Field<TextBox>(form, "myTextBox" + (i + 1)).Text = key.Split('-')[i];
            activate.PerformClick();
        }
        CloseActivation(form);
        Assert.Equal(new[] { "Please enter a product key and try again.", NotValid, "The key ABCD-EFGH-IJKL-MNOP is not registered." }, editor.Messages);
        Assert.Equal(before, names.Select(Online.Setting<object>).ToArray());
    }

    [Fact]
    public void SupportLiveChatAndBuyNowOpenTheirPages()
    {
        editor.Click("button1");
        editor.Click("chatNow");
        ActivationForm form = OpenActivation();
        Online.Field<Button>(form, "buyNowBtn").PerformClick();
        CloseActivation(form);
        // Pages are opened outside the test's thread of control, so the test waits up to 10 s for
        // all three lines.
        Assert.True(Online.Within(10, () => Online.Opened().Length == 3));
        // Both lists are sorted because the three pages may be recorded in any order.
        Assert.Equal(new[] { ExternalUrls.BuyNow, ExternalUrls.LiveChatURL, ExternalUrls.Support }.OrderBy(u => u), Online.Opened().OrderBy(u => u));
        Assert.Empty(editor.Messages);
    }

    [Fact]
    public void SupportAndBuyNowSaySoWhenOffline()
    {
        Online.Offline(() =>
        {
            editor.Click("button1");
            ActivationForm form = OpenActivation();
            Online.Field<Button>(form, "buyNowBtn").PerformClick();
            CloseActivation(form);
        });
        // Support and buy now each report the lost connection once, and nothing is opened.
        Assert.Equal(new[] { NoConnection, NoConnection }, editor.Messages);
        Assert.Empty(Online.Opened());
    }

    // A download that the user cancels (here while a local server holds back the reply, which it
    // sends afterwards), or that fails, installs nothing and records no new version.
    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void UpdateDownloadCancelledOrFailedInstallsNothing(bool cancel)
    {
        // The URL is restored afterwards; the stored version must be the same at the end.
        string url = ExternalUrls.updateSoftUrl, version = Online.Row(Online.Data.Selectsetting1())[0];
        IWebProxy online = WebRequest.DefaultWebProxy;
        var server = new TcpListener(IPAddress.Loopback, 0);
        server.Start();
        try
        {
            // A WebProxy with no address sends the request straight to the local listener.
            if (cancel) WebRequest.DefaultWebProxy = new WebProxy();
            // On cancel the download goes to the local listener, which accepts the connection but
            // holds back the reply. Otherwise it goes to a page that is missing, which gives a
            // 404.
            ExternalUrls.updateSoftUrl = cancel ? "http://127.0.0.1:" + ((IPEndPoint)server.LocalEndpoint).Port + "/setup.exe"
                : ExternalUrls.Domain + "image_editor_service/usa/missing.txt";
            using (var form = new paintWindow.Windows.Updateversions("Software", "2.0"))
            {
                form.Show();
                if (cancel)
                {
                    // Waits until the download has connected, so the cancel click comes while it
                    // is in flight.
                    Assert.True(Online.Within(10, server.Pending));
                    using (TcpClient client = server.AcceptTcpClient())
                    {
                        // Cancel is clicked while the reply is held back, then the reply is sent.
                        // A write that fails because the connection is already closed is ignored.
                        Online.Field<Button>(form, "btndownloadesighn").PerformClick();
                        byte[] reply = System.Text.Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Length: 5\r\nConnection: close\r\n\r\nsetup");
                        try { client.GetStream().Write(reply, 0, reply.Length); } catch (IOException) { }
                    }
                }
                // Pumps events for 3 s so the cancel or failure handler can run and post its
                // message before the form is disposed.
                Online.Within(3, () => false);
            }
        }
        finally
        {
            ExternalUrls.updateSoftUrl = url;
            WebRequest.DefaultWebProxy = online;
            server.Stop();
        }
        // Exactly one message, and it names the reason.
        Assert.StartsWith(cancel ? "Update cancel by user!" : "Update failed: The remote server returned an error: (404)", Assert.Single(editor.Messages));
        Assert.Equal(version, Online.Row(Online.Data.Selectsetting1())[0]);
        Assert.Empty(Online.Opened());
    }

    [Fact]
    public void ValidateKeyShowsTheVerdictOfEachCode()
    {
        using (var form = new ActivationForm())
            foreach (int code in new[] { 300, 700, 800, 900, 1000, 1 }) form.ValidateKey(code, "text " + code);
        string activated = "Your product has been activated successfully.";
        Assert.Equal(new[] { "text 300", NotValid, activated, NotValid, activated, "text 1" }, editor.Messages);
    }
}

/// <summary>The start, the trial and the update check, each in a window of its own.</summary>
public class OnlineStartTests
{
    private const string Offer = "New software update available now. Do you want to update your software with new features?";
    private const string Restart = "You must be restart your application to install updates.";

    [Fact]
    public void StartOnlineTakesTheServersRefusal()
    {
        using (var editor = new Editor())
        {
            // Startup online takes the server's refusal: 0 days, and a trial row starting seven
            // days ago, ending now, with "0" days.
            Assert.Equal(0, Online.Setting<int>("ActDaysRemaining"));
            string[] trial = Online.Row(Online.Data.SelectFromTrial());
            Online.Near(-7, trial[0]);
            Online.Near(0, trial[1]);
            Assert.Equal("0", trial[2]);
            Assert.StartsWith("YOUR TRIAL VERSION OF ", editor.Get<Label>("lblHomeMessageDescription1").Text);
            Assert.True(editor.Get<Label>("label26").Visible);
            // With no days left, a save on the new window is refused just as in the file tests.
            editor.Open();
            editor.FileToSave = Path.Combine(Editor.Temp, "online.png");
            editor.Click("toolStripButton2");
            Assert.StartsWith("Please Purchase The Full Version of ", Assert.Single(editor.Messages));
            Assert.False(File.Exists(editor.FileToSave));
        }
    }

    [Fact]
    public void StartOfflineTakesTheDaysFromTheDatabase()
    {
        Online.Data.InsertIntoTrial();
        // Records 3 days for this machine, which the offline start must read from the database.
        Online.Data.UpdateDatabase(3, Online.Mac, true);
        Online.Offline(() =>
        {
            using (var editor = new Editor())
            {
                Assert.Equal(3, Online.Setting<int>("ActDaysRemaining"));
                Assert.Equal("You are using the Trial Version.", editor.Get<Label>("lblHomeMessageDescription1").Text);
                Assert.Equal("Days remaining: 3", editor.Get<Label>("lblHomeMessageDescription2").Text);
            }
        });
    }

    // The designer hides the trial button; the program's own trial here has 3 days left, which the server refuses.
    [Fact]
    public void TrialFromTheActivationFormTakesTheServersDays()
    {
        using (var editor = new Editor())
        {
            // The database says 3 days, but the server's answer gives 0.
            Online.Data.UpdateDatabase(3, Online.Mac, true);
            ActivationForm form = Online.OpenActivation(editor);
            Button trial = Online.Field<Button>(form, "activateTrial");
            // PerformClick only clicks a button that can be selected, and that needs it to be
            // visible.
            trial.Visible = true;
            trial.PerformClick();
            // The trial opens a second main window; the one that is not the fixture's is the one
            // under test.
            Form1 started = Application.OpenForms.OfType<Form1>().Single(f => f != editor.Form);
            Assert.True(form.IsDisposed, "form");
            Assert.Equal(0, Online.Setting<int>("ActDaysRemaining"));
            Assert.Equal("Trial", Online.Setting<string>("ActVersionType"));
            Online.Near(0, Online.Setting<DateTime>("ActExpiryDate").ToString());
            Assert.StartsWith("YOUR TRIAL VERSION OF ", Online.Field<Label>(started, "lblHomeMessageDescription1").Text);
            // Closing a window ends the program (Application.Exit), so both close.
            started.Close();
            Application.DoEvents();
            Assert.True(started.IsDisposed, "started " + string.Join("|", editor.Messages));
        }
    }

    // The check at start waits 5 s before it compares.
    [Fact]
    public void UpdateCheckFindsNothingNewer()
    {
        using (var editor = new Editor())
        {
            // The check at start finds nothing newer and posts no message, so none may appear
            // within 7 s.
            Assert.False(Online.Within(7, () => editor.Messages.Any()));
            // Each click checks again.
            foreach (int clicks in new[] { 1, 2 })
            {
                editor.Click("buttonUpdate");
                // Each click adds exactly one message; waiting for the count keeps the two replies
                // apart.
                Assert.True(Online.Within(15, () => editor.Messages.Count == clicks));
                Assert.True(Online.Within(2, () => editor.Get<Button>("buttonUpdate").Enabled));
            }
            Assert.Equal(new[] { "No update available!", "No update available!" }, editor.Messages);
            // A reply with no version in it: the user is told, and the buttons come back.
            string url = ExternalUrls.UpdateVersion;
            // This page has no version in its reply, which leads to the "unable to check" path.
            ExternalUrls.UpdateVersion = ExternalUrls.Domain + "no-such-page";
            try
            {
                editor.Click("buttonUpdate");
                Assert.True(Online.Within(15, () => editor.Messages.Count == 3));
            }
            finally { ExternalUrls.UpdateVersion = url; }
            Assert.Equal("Unable to check for update. Please try again later.", editor.Messages[2]);
            Assert.True(Online.Within(2, () => editor.Get<Button>("buttonUpdate").Enabled && editor.Get<Button>("activateBtn").Enabled));
        }
    }

    [Fact]
    public void NewerVersionIsDownloadedRecordedAndBackedUp()
    {
        Online.Data.Selectsetting1().Close();
        using (var connection = new SQLiteConnection("Data Source=" + Online.Database))
        using (var command = new SQLiteCommand("UPDATE setting SET Softversion = @version", connection))
        {
            connection.Open();
            // 0.5 is older than the version the server reports, so the start offers the update.
            command.Parameters.AddWithValue("@version", 0.5);
            command.ExecuteNonQuery();
        }
        // Cleared so that only the installer's launch is counted.
        File.Delete(Online.OpenedFile);
        using (var editor = new Editor())
        {
            // The failure text lists the messages and the open forms, to show where the flow
            // stopped.
            Assert.True(Online.Within(30, () => editor.Messages.Contains(Restart)), string.Join("|", editor.Messages) + "|" + string.Join("|", Application.OpenForms.Cast<Form>().Select(f => f.GetType().Name + f.Visible)));
            Assert.Equal(new[] { Offer, Restart }, editor.Messages);
            // The installer is saved in the program's folder under the file name taken from the
            // update URL.
            string name = Path.GetFileName(ExternalUrls.updateSoftUrl), installer = AppDomain.CurrentDomain.BaseDirectory + name;
            Assert.Equal("Stand-in installer " + name + " for version 1.0\n", File.ReadAllText(installer));
            Assert.Equal("1", Online.Row(Online.Data.Selectsetting1())[0]);
            // The backup is searched for anywhere under ApplicationData; exactly one copy must
            // exist, byte for byte the same as the updated database.
            string backup = Directory.GetFiles(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "ixlania.sqlite", SearchOption.AllDirectories).Single();
            Assert.Equal(File.ReadAllBytes(Online.Database), File.ReadAllBytes(backup));
            Assert.True(Online.Within(10, () => Online.Opened().Contains(installer)));
        }
    }
}

/*
 * Handles the main editing form's toolbar, menu and sidebar clicks, and its startup and licensing
 * checks. Opening a file copies it into a 32-bit bitmap kept in originalBitmap and a second
 * working copy in newImage, which pictureBox1 displays and which saving, gray conversion and the
 * rotate handlers change. Most edits first push the picture as it was onto undoList, then work on
 * a clone and make the clone the working bitmap when the box is showing it. Saving goes through
 * SaveBitmap, which allows a write only when the settings' version type, the remaining days and a
 * save counter in the registry permit it. On load the form shows a splash screen, makes sure the
 * registry key exists, refreshes activation and starts a 12-minute timer that repeats the
 * activation and expiry checks. Nearly every handler ends in an empty catch, so a failure leaves
 * the form as it was and shows no message.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.IO;
using System.Drawing.Printing;
using System.Drawing.Imaging;
using Microsoft.Win32;
using paintWindow.Connection;
using System.Threading;
using paintWindow.Classes;
using SplashScreen;
using paintWindow.Windows;
using paintWindow.Properties;

namespace paintWindow
{
    public partial class Form1 : Form
    {
        #region ToolStripButton7
        /// <summary>
        /// Saves the picture as it was before drawText runs, so the drawn text can be undone.
        /// Failures inside drawText are caught by the inner catch, so the undo entry stays even
        /// when nothing is drawn.
        /// </summary>
        private void toolStripButton7_Click(object sender, EventArgs e)
        {
            try
            {
                // The null-conditional Clone pushes a null entry when no picture is shown, instead
                // of throwing.
                undoList.Push((Image)pictureBox1.Image?.Clone());
                try
                {
                    drawText();
                }
                catch { }
            }
            catch { }

        }
        #endregion

        /// <summary>
        /// Clears the canvas. Setting newImage to null makes the handlers below that check newImage
        /// != null act as though no picture is loaded. toolStripButton4_Click repeats the same
        /// three steps.
        /// </summary>
        private void toolStripButton1_Click(object sender, EventArgs e)
        {
            try
            {
                pictureBox1.Refresh();
                pictureBox1.Image = null;
                newImage = null;
            }
            catch
            {
            }
        }
        private void toolStripButton4_Click(object sender, EventArgs e)
        {
            try
            {
                pictureBox1.Refresh();
                pictureBox1.Image = null;
                newImage = null;
            }
            catch
            {
            }
        }

        #region OpenImage and stroe copy
        /// <summary>
        /// Shows the open dialog. On OK, it loads the file, resets the editor state for the new
        /// picture and returns the working bitmap. If the dialog is cancelled, nothing changes and
        /// it returns whatever newImage already held, which can be null.
        /// </summary>
        public Bitmap openImage()
        {
            // Only jpg, jpeg, gif and bmp files are offered. Other formats can still be typed in,
            // and a decode failure goes to the caller's catch.
            openDialog.Filter = "Image Files(*.jpg; *.jpeg; *.gif; *.bmp)|*.jpg; *.jpeg; *.gif; *.bmp";
            if (openDialog.ShowDialog() == DialogResult.OK)
            {
                // The reader is used only for its BaseStream. Because the decoded image is copied
                // into a new Bitmap before sr.Close(), closing the stream does not invalidate the
                // picture, which GDI+ would require for an image still tied to its stream.
                StreamReader sr = new StreamReader(openDialog.FileName);
                // Pictures are kept as 32-bit ARGB: libgdiplus crashes rotating a 24-bit BMP or JPEG and
                // draws none at its own size (View > Normal).
                using (Image opened = Image.FromStream(sr.BaseStream)) originalBitmap = new Bitmap(opened);
                sr.Close();
                // At this point previewBitmap and originalBitmap are the same object, not two
                // copies, and it is that object that ApplyColorBalance(true) runs against.
                previewBitmap = originalBitmap;
                pictureBox1.Image = previewBitmap;
                ApplyColorBalance(true);
                this.Cursor = Cursors.WaitCursor;
                // new Bitmap(originalBitmap) makes a separate pixel copy, so later edits to
                // newImage do not reach the originalBitmap pushed onto undoList below.
                newImage = new Bitmap(originalBitmap);
                this.Cursor = Cursors.Default;
                pictureBox1.Image = newImage;
                // The unedited picture becomes the bottom undo entry for this file.
                undoList.Push(originalBitmap);
                pictureBox1.Refresh();
                // Zoom fits the picture inside the box while keeping its aspect ratio. zoomIn and
                // zoomOut later switch the box to StretchImage.
                pictureBox1.SizeMode = PictureBoxSizeMode.Zoom;
                pictureBox1.Refresh();

                #region Image Editor
                // GAimg is created with the working bitmap's width and height. The resize tab
                // later reports GAimg.GAWidth and GAimg.GAHeight as the original size.
                GAimg = new paintWindow.GAImage(newImage.Width, newImage.Height);
                imgHelper = new paintWindow.ImageHelper();

                OrigImgRadioBtn.Checked = true;
                // Records the opened size, for example 800 x 600 for an 800 by 600 pixel file, and
                // selects the original-size option to match.
                OriginalImageSize = new System.Drawing.Size(newImage.Width, newImage.Height);
                InitialiseHuePictureBox();
                #endregion
                #region Reseting Trackbar
                // All adjustment sliders go back to 0, so positions left over from the previous
                // picture do not appear to apply to this one.
                hueSlider.Value = 0;
                TemperatureSlider.Value = 0;
                RedTintScroll.Value = 0;
                GreenTintScroll.Value = 0;
                blueTintScroll.Value = 0;
                SaturationSlider.Value = 0;
                red.Value = 0;
                green.Value = 0;
                blue.Value = 0;
                alpha.Value = 0;
                #endregion
            }
            // Callers such as zoomIn ignore this return value and rely on the newImage field
            // instead.
            return newImage;

        }

        /// <summary>
        /// Returns the working bitmap reference itself, not a copy, so a caller that changes it
        /// also changes the displayed picture.
        /// </summary>
        public Bitmap storeImageCopy()
        {
            return newImage;
        }
        #endregion
        #region SaveImage
        /// <summary>
        /// Runs ApplyColorBalance(false) before the null check, refuses to save when no picture is
        /// loaded, and passes the path chosen in sDlg to SaveBitmap.
        /// </summary>
        private void toolStripButton2_Click(object sender, EventArgs e)
        {
            try
            {
                ApplyColorBalance(false);
                if (newImage == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                if (System.Windows.Forms.DialogResult.OK == sDlg.ShowDialog())
                {

                    SaveBitmap(sDlg.FileName);

                }
            }
            catch
            {

            }

        }
        #endregion

        #region SaveBitmap
        /// <summary>
        /// Writes newImage to saveFilePath only if the license allows it. A Trial version saves
        /// while days remain and the registry counter is below 2, then raises the counter by one.
        /// Trace: counter 0 saves and becomes 1, counter 1 saves and becomes 2, and counter 2 is
        /// refused, so a trial allows two saves. A Full version saves while days remain and
        /// confirms with a message. Any other version type is refused. If the registry key is
        /// missing, key is null, GetValue throws, and the catch swallows it, so nothing is written
        /// and no message appears.
        /// </summary>
        public void SaveBitmap(string saveFilePath)
        {
            try
            {
                // ActDaysRemaining is refreshed by ApplicationActivation, so this value reflects
                // the last activation check.
                int daysLeft = Convert.ToInt32(Settings.Default.ActDaysRemaining);
                Microsoft.Win32.RegistryKey key = Registry.LocalMachine.OpenSubKey("Software\\LansatiaImageEditor");
                // The counter is stored as a string, the form written by registryentry and below,
                // and is converted here. A null value converts to 0.
                string value = (string)key.GetValue("counter");
                int count = Convert.ToInt32(value);
                if (Settings.Default.ActVersionType == "Trial")
                {
                    // The Trial test is repeated inside the Trial branch. Only the days and
                    // counter conditions decide this branch.
                    if (Settings.Default.ActVersionType == "Trial" && daysLeft > 0 && count < 2)
                    {
                        _bitmapPath = saveFilePath;
                        // Any existing file at the path is deleted before writing. If Save then
                        // fails, the old file is already gone.
                        if (File.Exists(saveFilePath))
                            File.Delete(saveFilePath);
                        // No ImageFormat is passed, so the extension typed in the dialog does not
                        // by itself choose the encoding.
                        newImage.Save(saveFilePath);
                        // The counter is read again rather than reused from count. OpenSubKey
                        // without a writable flag gives a read-only key, so the write goes through
                        // CreateSubKey, which opens the existing key for writing.
                        Microsoft.Win32.RegistryKey tkey = Registry.LocalMachine.OpenSubKey("Software\\LansatiaImageEditor");
                        string tvalue = (string)tkey.GetValue("counter");
                        count = Convert.ToInt32(tvalue) + 1;

                        Microsoft.Win32.RegistryKey trialkey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\LansatiaImageEditor");
                        trialkey.SetValue("counter", count.ToString());

                        trialkey.Close();

                    }
                    else
                    { 
                        MessageBox.Show(this, "Please Purchase The Full Version of LANSATIA Image Editor", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                }
                else
                {
                    // The Full check works the same way but has no save limit. Only the remaining
                    // days matter.
                    if (Settings.Default.ActVersionType == "Full" && daysLeft > 0)
                    {
                        _bitmapPath = saveFilePath;
                        if (File.Exists(saveFilePath))
                            File.Delete(saveFilePath);
                        newImage.Save(saveFilePath);
                        MessageBox.Show(this, "Save Successfully.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);

                    }
                    else
                    {
                        MessageBox.Show(this, "Please Purchase The Full Version of LANSATIA Image Editor", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return;
                    }
                }
            }
            catch
            {
            }
        }
        #endregion
        #region OPEN IMAGE
        /// <summary>
        /// Open button. If a picture is already shown, the box goes back to 618 x 388 before the
        /// dialog appears. The editing toolbar is enabled whenever newImage is non-null afterwards,
        /// including when the dialog was cancelled while an earlier picture was loaded.
        /// </summary>
        private void toolStripButton3_Click(object sender, EventArgs e)
        {
            try
            {
                try
                {
                    if (pictureBox1.Image != null)
                    {
                        pictureBox1.Width = 618;
                        pictureBox1.Height = 388;
                        pictureBox1.Image = null;
                    }
                    openImage();
                }
                catch { }
                // This runs even after a failed open, because the inner catch swallows openImage's
                // exceptions.
                if (newImage != null)
                {
                    toolStripButton1.Enabled = true;
                    toolStripButton2.Enabled = true;
                    toolStripButton22.Enabled = true;
                    toolStripButton25.Enabled = true;
                    toolStripButton26.Enabled = true;
                    toolStripButton27.Enabled = true;
                    toolStripButton28.Enabled = true;
                    toolStripButton29.Enabled = true;
                    toolStripButton30.Enabled = true;
                    toolStripButton32.Enabled = true;
                    toolStripButton4.Enabled = true;
                    toolStrip7.Enabled = true;
                    grayScale.Enabled = true;
                    toolStrip8.Enabled = true;
                    toolStrip9.Enabled = true;
                    ScreenSot.Enabled = true;
                }
            }
            catch { }
        }
        #endregion
        #region REGISTRY ENTRY
        /// <summary>
        /// Creates the application's registry key with a counter of "0" only when the key does not
        /// exist yet, so the trial save count carries over between runs. This runs during
        /// Form1_Load, before any save can read the counter.
        /// </summary>
        public void registryentry()
        {
            try
            {
                Microsoft.Win32.RegistryKey key;
                key = Registry.LocalMachine.OpenSubKey("Software\\LansatiaImageEditor");
                if (key != null)
                {
                }
                else
                {
                    Microsoft.Win32.RegistryKey tkey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\LansatiaImageEditor");

                    tkey.SetValue("counter", "0");
                    tkey.Close();
                }
            }
            catch
            {
            }
        }
        #endregion
        #region Form1 Load Events
        /// <summary>
        /// Startup order: splash screen, registry key, activation check, timer, trial label, text
        /// box mover, font list, background update check and side toolbar. Each step has its own
        /// try where shown, so a failing step does not stop the later ones. The font list, update
        /// thread and sidebar share the outer try, so a font failure skips them.
        /// </summary>
        private void Form1_Load(object sender, EventArgs e)
        {
            try
            {
                try
                {
                    // ShowSplashScreeen sleeps about 5.5 seconds on the calling thread, so the
                    // form stays unresponsive until the splash closes.
                    ShowSplashScreeen();
                }
                catch
                {
                }

                #region Registry Entry
                try
                {
                    // Must run before any save, because SaveBitmap reads the counter value from
                    // this key.
                    registryentry();
                }
                catch
                {
                }
                #endregion
                #region ApplicationActivation
                try
                {
                    // Fills ActDaysRemaining before it is read below to decide whether label26 is
                    // shown.
                    ApplicationActivation();
                }
                catch { }
                #endregion
                MainFormTimerHandling = new System.Windows.Forms.Timer();
                this.MainFormTimerHandling.Tick += new System.EventHandler(this.MainFormTimerHandling_Tick);
                // 12 minutes in milliseconds: 12 * 60 * 1000 = 720000, so Tick fires every 12
                // minutes.
                this.MainFormTimerHandling.Interval = 12 * 60 * 1000;

                MainFormTimerHandling.Start();
                // label26 is hidden only for a Full version with days left. Trial, expired and
                // unknown versions show it.
                int daysLeft = Convert.ToInt32(Settings.Default.ActDaysRemaining);
                if (Settings.Default.ActVersionType == "Full" && daysLeft > 0)
                {
                    label26.Visible = false;
                }
                else
                {
                    label26.Visible = true;
                }

                // Hands textBox1 to ControlManager.ControlMoverOrResizer.Init.
                ControlManager.ControlMoverOrResizer.Init(textBox1);

                #region Adding Fonts And Font Size
                foreach (FontFamily family in FontFamily.Families)
                {
                    // Fills the font combo box with each installed family's name as returned by
                    // GetName(1).
                    toolStripComboBox2.Items.Add(family.GetName(1));
                }

                try
                {
                    // checkUpdate(0) runs on a new thread so Load does not wait for it. A new
                    // Thread is a foreground thread by default, so it can keep the process running
                    // until it returns.
                    ThreadStart threadStart = new ThreadStart(() => checkUpdate(0));
                    Thread t = new Thread(threadStart);
                    t.Start();
                }
                catch
                {
                }
                #region ShowSideToolBar
                try
                {
                    // ShowSideToolBar also pushes an undo entry. At load no picture is shown, so
                    // that entry is null.
                    ShowSideToolBar();
                }
                catch
                { }
                #endregion
                #endregion
            }
            catch
            {
            }
        }
        #endregion
        #region MainFormTimerHandling Event &&ApplicationActivation
        /// <summary>
        /// Runs every 12 minutes, and secondsCounter goes up by one per tick, so it counts ticks.
        /// The activation and expiry checks run when a tick sees a positive multiple of 43200 (12 *
        /// 60 * 60). After a run the counter is set to 1 and then incremented to 2 in the same
        /// tick, so the next run comes when a tick sees 43200 again, 43199 ticks later.
        /// </summary>
        private void MainFormTimerHandling_Tick(object sender, EventArgs e)
        {
            try
            {
                if (secondsCounter % (12 * 60 * 60) == 0)
                {
                    // Keeps a counter of 0 from running the checks, since 0 % 43200 is also 0.
                    if (secondsCounter > 0)
                    {
                        ApplicationActivation();
                        ValidityExpired();
                        secondsCounter = 1;
                    }
                }
                secondsCounter++;
            }
            catch
            {
            }
        }

        /// <summary>
        /// This Function Is For Messages When Application Expired
        /// </summary>
        private void ValidityExpired()
        {
            // Reads the remaining days and version point that ApplicationActivation stored, and
            // saves the settings in both branches. When the days are below 1, it fills
            // lblLicenseExpireText2 with the Trial or Full text. An unknown version point leaves
            // the label unchanged. It then opens a Notification form unless one is already open.
            try
            {
                // Get Remaining Days Of The Software.
                int remainingDays = Settings.Default.ActDaysRemaining;

                // Get Version Of The Software.
                int versionType = Settings.Default.ActVersionPoint;

                // If Remaining Days Is Less Than 1 Then Its Expired
                if (remainingDays < 1)
                {
                    // Save Settings.
                    Settings.Default.Save();

                    switch (versionType)
                    {
                        case (int)ApplicationVersionType.Trial:
                            {
                                // The label's Tag holds the format string. If Tag is null,
                                // ToString throws, the catch skips the notification, and the
                                // expiry goes unannounced for that run.
                                lblLicenseExpireText2.Text = string.Format(lblLicenseExpireText2.Tag.ToString(), TextMessages.Trial);
                                break;
                            }
                        case (int)ApplicationVersionType.Full:
                            {
                                lblLicenseExpireText2.Text = string.Format(lblLicenseExpireText2.Tag.ToString(), TextMessages.Full);
                                break;

                            }
                    }

                    Notification notify = null;
                    // Checking for an open Notification keeps repeated timer runs from stacking
                    // several copies.
                    if (!IsFormAlreadyOpen(typeof(Notification)))
                    {
                        notify = new Notification();
                        notify.Show();
                    }
                }
                else
                {
                    Settings.Default.Save();
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Check If Form Is Already Open
        /// </summary>
        /// <param name="FormType"></param>
        /// <returns></returns>

        public static bool IsFormAlreadyOpen(Type FormType)
        {
            // Compares exact runtime types, so a form derived from FormType does not count as a
            // match. It scans Application.OpenForms in order and stops at the first match.
            foreach (Form OpenForm in Application.OpenForms)
            {
                if (OpenForm.GetType() == FormType)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// This Function Checks If The Application Is Activated And Still Valid.
        /// </summary>
        private void ApplicationActivation()
        {
            // Online, it records a Trial or Full row through _SQLiteProcess, asks the matching URL
            // for the remaining days (formatted with the MAC address, plus the product key for
            // Full), stores the days and the expiry date, updates the database and saves the
            // settings. Offline, it takes the days from Application_Activation's local functions
            // instead. It then sets the home labels. For a version point that is neither Trial nor
            // Full, RemainingDays stays 0 and no label is changed.
            try
            {
                int RemainingDays = 0;
                int versionType = Settings.Default.ActVersionPoint;
                // The MAC address is read before the connectivity check, though only the online
                // branch uses it, in the URLs and the database update.
                string macAddress = Internet_WebRequest.GetMacAddress();
                // First Of All Check If The Internet Exists.
                if (Internet_WebRequest.CheckInternet())
                {
                    // Check The Type Of Version.
                    switch (versionType)
                    {
                        case (int)ApplicationVersionType.Trial:
                            {
                                _SQLiteProcess.InsertIntoTrial();
                                // Get Count Of Remaining Days Of Trial Version From URL.
                                RemainingDays = Application_Activation.GetRemainingDays(string.Format(ExternalUrls.TrialDaysReamining, macAddress, ""));
                                Settings.Default.ActDaysRemaining = RemainingDays;
                                // The expiry date is recalculated from now on every call. For
                                // example, 10 remaining days gives a date ten days after this
                                // check, so it moves with whatever count the server reports.
                                Settings.Default.ActExpiryDate = DateTime.Now.AddDays(RemainingDays);

                                // Update Database.
                                _SQLiteProcess.UpdateDatabase(RemainingDays, macAddress, true);

                                // Save Settings.
                                Settings.Default.Save();
                                break;
                            }
                        case (int)ApplicationVersionType.Full:
                            {

                                _SQLiteProcess.InserIntoFull();
                                // Get Count Of Remaining Days Of Full Version From URL.
                                RemainingDays = Application_Activation.GetRemainingDays(string.Format(ExternalUrls.FullDaysReamining, macAddress, Settings.Default.ActProductKey));

                                // Set Remaining Days In Settings.
                                Settings.Default.ActDaysRemaining = RemainingDays;
                                // Same date calculation as the Trial case, based on the Full
                                // version's count.
                                Settings.Default.ActExpiryDate = DateTime.Now.AddDays(RemainingDays);

                                // Update Database.
                                _SQLiteProcess.UpdateDatabase(RemainingDays, macAddress, false);

                                // Save Settings.
                                Settings.Default.Save();
                                break;
                            }
                    }
                }
                // If Internet Doesnot Exist
                else
                {
                    // Check The Type Of Version.
                    switch (versionType)
                    {
                        case (int)ApplicationVersionType.Trial:
                            {
                                // Get Remaining Days From Local
                                RemainingDays = Application_Activation.ReturnTrialVersionReaminingDays();

                                // Set Remaining Days In Settings.
                                Settings.Default.ActDaysRemaining = RemainingDays;
                                // Offline, the expiry date comes from the locally returned count
                                // in the same way.
                                Settings.Default.ActExpiryDate = DateTime.Now.AddDays(RemainingDays);

                                // Save Settings.
                                Settings.Default.Save();
                                break;
                            }
                        case (int)ApplicationVersionType.Full:
                            {
                                RemainingDays = Application_Activation.ReturnFullVersionReaminingDays();

                                // Set Remaining Days In Settings.
                                Settings.Default.ActDaysRemaining = RemainingDays;
                                // The Full offline count is stored the same way as the Trial one.
                                Settings.Default.ActExpiryDate = DateTime.Now.AddDays(RemainingDays);

                                // Save Settings.
                                Settings.Default.Save();
                                break;
                            }
                    }
                }

                // If Settings.Default.ActVersionPoint == (int)ApplicationVersionType.Trial Then
                if (Settings.Default.ActVersionPoint == (int)ApplicationVersionType.Trial)
                {
                    // "Less than 1" covers both 0 and negative counts, so either shows the expired
                    // text.
                    if (RemainingDays < 1)
                    {
                        // The expired text is fixed rather than taken from the Tag, and the label
                        // moves to (200, 12). The second label is still formatted but hidden.
                        lblHomeMessageDescription1.Text = "YOUR TRIAL VERSION OF LANSATIA IMAGE EDITOR HAS EXPIRED."; ;
                        lblHomeMessageDescription1.Location = new System.Drawing.Point(200, 12);
                        lblHomeMessageDescription2.Text = string.Format(lblHomeMessageDescription2.Tag.ToString(), RemainingDays.ToString());
                        lblHomeMessageDescription2.Visible = false;
                    }
                    else
                    {
                        // Both labels use their Tag as a format string. The first gets the version
                        // text and the second gets the day count, for example "5".
                        lblHomeMessageDescription1.Text = string.Format(lblHomeMessageDescription1.Tag.ToString(), TextMessages.Trial);
                        lblHomeMessageDescription2.Text = string.Format(lblHomeMessageDescription2.Tag.ToString(), RemainingDays.ToString());
                        lblHomeMessageDescription2.Visible = true;
                    }
                }

                // If Settings.Default.ActVersionPoint == (int)ApplicationVersionType.Full Then
                if (Settings.Default.ActVersionPoint == (int)ApplicationVersionType.Full)
                {
                    if (RemainingDays < 1)
                    {
                        lblHomeMessageDescription1.Text = "YOUR FULL VERSION OF LANSATIA IMAGE EDITOR HAS EXPIRED.";
                        lblHomeMessageDescription1.Location = new System.Drawing.Point(200, 12);
                        lblHomeMessageDescription2.Text = string.Format(lblHomeMessageDescription2.Tag.ToString(), RemainingDays.ToString());
                        lblHomeMessageDescription2.Visible = false;
                        // Only the Full branches change activateBtn: it shows when expired and
                        // hides otherwise. The Trial branches leave it as it was.
                        activateBtn.Visible = true;
                    }
                    else
                    {
                        lblHomeMessageDescription1.Text = string.Format(lblHomeMessageDescription1.Tag.ToString(), TextMessages.Full);
                        lblHomeMessageDescription2.Text = string.Format(lblHomeMessageDescription2.Tag.ToString(), RemainingDays.ToString());
                        lblHomeMessageDescription2.Visible = true;
                        activateBtn.Visible = false;
                    }
                }
            }
            catch
            { }
            // Sits outside the try, so the forced collection runs whether or not the check failed.
            GC.Collect();
        }

        /// <summary>
        /// This Funtion Shows Splash Screen.
        /// </summary>
        private static void ShowSplashScreeen()
        {
            // Shows three fixed status texts with pauses of 500, 2000 and 3000 ms, 5.5 seconds in
            // total, then closes the splash. The statuses do not follow any real loading work.
            try
            {
                SplashScreen.SplashScreen.ShowSplashScreen();
                SplashScreen.SplashScreen.SetStatus("Load Threads");
                Thread.Sleep(500);

                SplashScreen.SplashScreen.SetStatus("Initializing Modules");
                Thread.Sleep(2000);

                SplashScreen.SplashScreen.SetStatus("Checking Product Activation");
                Thread.Sleep(3000);

                SplashScreen.SplashScreen.CloseForm();
            }
            catch
            { }
        }
        #endregion
        #region Red, Green, Blue,Alpha
        /// <summary>
        /// Each color slider handler repaints the pictureBox3 swatch with paintColor and shows its
        /// own value with a one-letter prefix, for example "R: 128".
        /// </summary>
        private void red_Scroll(object sender, EventArgs e)
        {
            try
            {
                // pictureBox3 takes paintColor as it stands when the slider moves. The slider
                // value itself only appears in the label text below.
                pictureBox3.BackColor = paintColor;
                redval.Text = "R: " + red.Value.ToString();
            }
            catch
            {
            }
        }
        private void green_Scroll(object sender, EventArgs e)
        {
            try
            {
                // Same as the red handler, for the green channel label.
                pictureBox3.BackColor = paintColor;
                greenval.Text = "G: " + green.Value.ToString();
            }
            catch
            {
            }
        }
        private void blue_Scroll(object sender, EventArgs e)
        {
            try
            {
                // Same as the red handler, for the blue channel label.
                pictureBox3.BackColor = paintColor;
                blueval.Text = "B: " + blue.Value.ToString();
            }
            catch
            {
            }
        }
        private void alpha_Scroll(object sender, EventArgs e)
        {
            try
            {
                // Same as the red handler, for the alpha label.
                pictureBox3.BackColor = paintColor;
                alphaval.Text = "A: " + alpha.Value.ToString();
            }
            catch
            {
            }
        }
        #endregion

        private void toolStripButton17_Click(object sender, EventArgs e)
        {
            try
            {
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
            }
            catch { }

        }
        
        #region Gray
        /// <summary>
        /// Changes newImage in place: bitmap is the same object, not a copy. Each pixel becomes the
        /// integer average of its red, green and blue values, for example (200, 100, 50) gives 350
        /// / 3 = 116. Color.FromArgb with three arguments sets alpha to 255, so transparency is
        /// lost. GetPixel and SetPixel run once per pixel, so large pictures take a long time.
        /// </summary>
        public void gray()
        {
            try
            {
                Bitmap bitmap = newImage;
                for (int i = 0; i < bitmap.Width; i++)
                {
                    for (int j = 0; j < bitmap.Height; j++)
                    {
                        Color c = bitmap.GetPixel(i, j);
                        int temp = (c.R + c.B + c.G) / 3;
                        bitmap.SetPixel(i, j, Color.FromArgb(temp, temp, temp));
                    }
                }
                // Resets the wait cursor that grayScale_Click sets. If an exception occurs, the
                // catch skips this line and the caller restores the cursor.
                this.Cursor = System.Windows.Forms.Cursors.Default;
                pictureBox1.Image = bitmap;


            }

            catch { }
        }
        /// <summary>
        /// Resizes newbmp with bilinear interpolation into a new bitmap that has the same pixel
        /// format. Each target pixel maps back to a fractional source position and blends the four
        /// source pixels around it. If either size is 0, the input is returned unchanged. Either
        /// way the result is also stored in updateImage. There is no try here, so exceptions from
        /// SetPixel or the Bitmap constructor reach the caller.
        /// </summary>
        public Bitmap ResizeBitmap(int newWidth, int newHeight, Bitmap newbmp)
        {
            Bitmap bitmapimg = newbmp;
            if (newWidth != 0 && newHeight != 0)
            {
                Bitmap sourceBMP = bitmapimg;
                Bitmap targetBMP = new Bitmap(newWidth, newHeight, sourceBMP.PixelFormat);

                // Calculate the source width and height in relation to the current zoom level.
                double sourceWidth = (double)sourceBMP.Width / newWidth;
                // These are source pixels per target pixel. Shrinking 400 wide to 200 gives 2.0,
                // and enlarging 100 wide to 300 gives about 0.333.
                double sourceHeight = (double)sourceBMP.Height / newHeight;

                double percentX, percentY;
                int yLoc, xLoc, xLoc2, yLoc2;
                Color tempColor;
                tempColor = new Color();
                Color tempColor2;
                tempColor2 = new Color();
                Color tempColor3;
                tempColor3 = new Color();
                Color tempColor4;
                tempColor4 = new Color();
                byte red, green, blue, red2, green2, blue2, red3, green3, blue3;

                for (int i = 0; i < targetBMP.Width; i++)
                {
                    for (int j = 0; j < targetBMP.Height; j++)
                    {
                        // Savage casting.  What's the nearest non-floating point number to sourceX and sourceY?
                        xLoc = (int)Math.Floor(i * sourceWidth);
                        yLoc = (int)Math.Floor(j * sourceHeight);

                        // Calculate the location of the next source pixel after the nearest integer value.
                        // Make sure this location doesn't fall outside the bounds of the source image.
                        xLoc2 = xLoc + 1;
                        // At the right and bottom edges the neighbour is clamped to the same
                        // pixel, so the four reads never go past the source bounds.
                        if (xLoc2 >= sourceBMP.Width)
                            xLoc2 = xLoc;

                        yLoc2 = yLoc + 1;
                        if (yLoc2 >= sourceBMP.Height)
                            yLoc2 = yLoc;

                        // Get a floating point number that represents the relative distance the new point
                        // is between the integer values.
                        percentX = (i * sourceWidth) - xLoc;
                        // Trace for the 100-to-300 case: i = 4 gives 4 * 0.333 = 1.333, so xLoc =
                        // 1, xLoc2 = 2 and percentX = 0.333. Pixel 1 is weighted 0.667 and pixel 2
                        // is weighted 0.333.
                        percentY = (j * sourceHeight) - yLoc;
                        double pcA = 1 - percentX;
                        double pcB = 1 - percentY;

                        // Get the 4 neighbouring pixel values from the source bitmap.
                        tempColor = sourceBMP.GetPixel(xLoc, yLoc);
                        tempColor2 = sourceBMP.GetPixel(xLoc2, yLoc); //pixels values
                        tempColor3 = sourceBMP.GetPixel(xLoc, yLoc2);
                        tempColor4 = sourceBMP.GetPixel(xLoc2, yLoc2);

                        // Interpolate linearly across the red, green and blue values to get a final colour
                        // for the bitmap pixel.
                        blue2 = (byte)(pcA * tempColor.B + percentX * tempColor2.B);
                        blue3 = (byte)(pcA * tempColor3.B + percentX * tempColor4.B);
                        // Blends horizontally along the two rows first, then vertically between
                        // them. Each byte cast drops the fraction instead of rounding.
                        blue = (byte)(pcB * blue2 + percentY * blue3);

                        green2 = (byte)(pcA * tempColor.G + percentX * tempColor2.G);
                        green3 = (byte)(pcA * tempColor3.G + percentX * tempColor4.G);
                        green = (byte)(pcB * green2 + percentY * green3);

                        red2 = (byte)(pcA * tempColor.R + percentX * tempColor2.R);
                        red3 = (byte)(pcA * tempColor3.R + percentX * tempColor4.R);
                        red = (byte)(pcB * red2 + percentY * red3);

                        // Set the new resized pixel.
                        targetBMP.SetPixel(i, j, Color.FromArgb(255, red, green, blue));
                    }
                }
                // A clone is returned, so the caller receives a different object from the one
                // filled in the loop.
                bitmapimg = (Bitmap)targetBMP.Clone();
            }
            updateImage = bitmapimg;
            return updateImage;
        }
        #endregion
        private void trackBar1_Scroll(object sender, EventArgs e)
        {
        }

        private void toolStripLabel5_Click(object sender, EventArgs e)
        {
        }

        #region Image Processing Process
        private void toolStripButton18_Click(object sender, EventArgs e)
        {
            try
            {
                // Only replaces imgProcess and invalidates the form. The cursor is switched to
                // wait and straight back with no work in between.
                imgProcess = new ImageProcess();
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                this.Invalidate();
                this.Cursor = System.Windows.Forms.Cursors.Default;
            }
            catch
            {
            }
        }
#endregion
        private void toolStripButton19_Click(object sender, EventArgs e)
        {

        }

        private void horigentalToolStripMenuItem_Click(object sender, EventArgs e)
        {

        }
        private void rotation90ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // A copy is turned, as for the flips, so that the undo entry keeps the picture before.
                Image img = (Image)pictureBox1.Image.Clone();
                img.RotateFlip(RotateFlipType.Rotate90FlipNone);
                // newImage is replaced only when the box is showing the working bitmap. Otherwise
                // the turn is visible on screen but not in what SaveBitmap writes. Unlike
                // rotateClockwise, this menu handler pushes no undo entry.
                if (pictureBox1.Image == newImage) newImage = (Bitmap)img;
                pictureBox1.Image = img;
            }
            catch
            {
            }
        }
        private void rotation180ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // A copy is turned, as for the flips, so that the undo entry keeps the picture before.
                Image img = (Image)pictureBox1.Image.Clone();
                // Rotate270FlipNone turns the copy a quarter turn anticlockwise.
                img.RotateFlip(RotateFlipType.Rotate270FlipNone);
                if (pictureBox1.Image == newImage) newImage = (Bitmap)img;
                pictureBox1.Image = img;
            }
            catch
            { }
        }
        private void flipHorizantalToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // A copy is flipped: libgdiplus ignores a flip of a bitmap it has drawn.
                Image img = (Image)pictureBox1.Image.Clone();
                // RotateNoneFlipX mirrors the copy left to right. No undo entry is pushed.
                img.RotateFlip(RotateFlipType.RotateNoneFlipX);
                if (pictureBox1.Image == newImage) newImage = (Bitmap)img;
                pictureBox1.Image = img;
            }
            catch
            {
            }
        }
        private void flipVerticalToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // A copy is flipped: libgdiplus ignores a flip of a bitmap it has drawn.
                Image img = (Image)pictureBox1.Image.Clone();
                // Rotate180FlipX gives the same result as RotateNoneFlipY, a top-to-bottom mirror.
                img.RotateFlip(RotateFlipType.Rotate180FlipX);
                if (pictureBox1.Image == newImage) newImage = (Bitmap)img;
                pictureBox1.Image = img;
            }
            catch
            {
            }
        }
        private void zoom50ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // Shrinks the box by zoomFactor in each direction. This menu item does not check
                // for a loaded picture or a minimum size.
                pictureBox1.Width -= zoomFactor;
                pictureBox1.Height -= zoomFactor;
                this.Invalidate();
            }
            catch
            {
            }
        }
        private void toolStripMenuItem2_Click(object sender, EventArgs e)
        {
            try
            {
                // Grows the box by zoomFactor in each direction without changing SizeMode. zoomIn
                // also switches SizeMode.
                pictureBox1.Width += zoomFactor;
                pictureBox1.Height += zoomFactor;
                this.Invalidate();
            }
            catch
            {
            }
        }

        private void toolStripButton20_Click(object sender, EventArgs e)
        {
            try
            {
                // Same growth as the menu item, without invalidating the form.
                pictureBox1.Width += zoomFactor;
                pictureBox1.Height += zoomFactor;
            }
            catch
            { }
        }
        #region Toolstrip Buuton 21 Click
        private void toolStripButton21_Click(object sender, EventArgs e)
        {
        }
        #endregion

        private void toolStripLabel1_Click(object sender, EventArgs e)
        {

        }

        private void toolStripComboBox2_Click(object sender, EventArgs e)
        {

        }

        private void toolStripComboBox3_Click(object sender, EventArgs e)
        {

        }

        #region Rotate CLockwise
        /// <summary>
        /// Pushing the shown image itself, rather than a clone, is enough here, because the turn is
        /// applied to a clone and the pushed object stays unchanged. With no picture shown, a null
        /// entry is pushed before Clone throws, and the catch swallows the exception.
        /// </summary>
        public void rotateClockwise()
        {
            try
            {
                undoList.Push(pictureBox1.Image);
                // A copy is turned, as for the flips, so that the undo entry keeps the picture before.
                Image img = (Image)pictureBox1.Image.Clone();
                img.RotateFlip(RotateFlipType.Rotate90FlipNone);
                if (pictureBox1.Image == newImage) newImage = (Bitmap)img;
                pictureBox1.Image = img;
            }
            catch
            {
            }
        }
        #endregion
        #region Rotate Anticlockwise
        public void rotateAnticlockwise()
        {
            try
            {
                // Same undo handling as rotateClockwise, with a quarter turn the other way.
                undoList.Push(pictureBox1.Image);
                // A copy is turned, as for the flips, so that the undo entry keeps the picture before.
                Image img = (Image)pictureBox1.Image.Clone();
                img.RotateFlip(RotateFlipType.Rotate270FlipNone);
                if (pictureBox1.Image == newImage) newImage = (Bitmap)img;
                pictureBox1.Image = img;
            }
            catch
            { }
        }
        #endregion
        #region FlipHorizantal
        public void flipHorizantal()
        {
            try
            {
                // A copy is flipped: libgdiplus ignores a flip of a bitmap it has drawn.
                Image img = (Image)pictureBox1.Image.Clone();
                // flipHorizantal and flipVertical push no undo entry, unlike the two rotate
                // methods.
                img.RotateFlip(RotateFlipType.RotateNoneFlipX);
                if (pictureBox1.Image == newImage) newImage = (Bitmap)img;
                pictureBox1.Image = img;

            }
            catch { }
        }
        #endregion
        #region FlipVertical
        public void flipVertical()
        {
            try
            {
                // A copy is flipped: libgdiplus ignores a flip of a bitmap it has drawn.
                Image img = (Image)pictureBox1.Image.Clone();
                // Rotate180FlipX is the vertical mirror, as in the menu handler.
                img.RotateFlip(RotateFlipType.Rotate180FlipX);
                if (pictureBox1.Image == newImage) newImage = (Bitmap)img;
                pictureBox1.Image = img;
            }
            catch
            {
            }
        }
        #endregion
        #region Zoom In And Zoom Out
        /// <summary>
        /// Grows the box by zoomFactor in both width and height and stretches the picture to fill
        /// it. Adding the same amount to both sides changes the shape: if zoomFactor were 50, a 618
        /// x 388 box would become 668 x 438. With no picture loaded, it shows a message and opens
        /// the file dialog instead.
        /// </summary>
        public void zoomIn()
        {
            try
            {
                if (newImage != null)
                {
                    pictureBox1.Width += zoomFactor;
                    pictureBox1.Height += zoomFactor;
                    pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage;
                    pictureBox1.Refresh();
                }
                else
                {
                    MessageBox.Show("Please Select Image");
                    try
                    {
                        openImage();
                    }
                    catch { }
                }
            }
            catch
            {
            }
        }
        public void zoomOut()
        {
            try
            {
                if (newImage != null)
                {
                    // Shrinks the box by zoomFactor in both directions, with the same stretching
                    // and no-picture fallback as zoomIn. It has no lower bound of its own.
                    pictureBox1.Width -= zoomFactor;
                    pictureBox1.Height -= zoomFactor;
                    pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage;
                    pictureBox1.Refresh();
                }
                else
                {
                    MessageBox.Show("Please Select Image");
                    try
                    {
                        openImage();
                    }
                    catch { }
                }
            }
            catch
            {
            }
        }
        #endregion
        #region Gary Scale
        /// <summary>
        /// The first click turns the working bitmap gray and sets isGray. A second click only
        /// clears isGray, and the picture stays gray unless the undo entry is used. An undo entry
        /// is pushed on every click, including when no picture is loaded.
        /// </summary>
        private void grayScale_Click(object sender, EventArgs e)
        {
            try
            {
                // The clone is taken before gray() changes newImage in place, so this entry keeps
                // the colors.
                undoList.Push((Image)pictureBox1.Image?.Clone());
                if (newImage != null)
                {
                    if (!isGray)
                    {
                        this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                        gray();
                        this.Cursor = System.Windows.Forms.Cursors.Default;
                        isGray = true;
                    }
                    else
                    {
                        isGray = false;
                    }
                }
            }
            catch { }
        }
#endregion
        #region Zoom In
        private void toolStripButton29_Click(object sender, EventArgs e)
        {
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                if (newImage != null)
                {
                    // Because of ||, the box keeps growing while either side is at most 3000. For
                    // example, 3050 x 2000 still grows. Otherwise the picture's size is only
                    // written to the console.
                    if (pictureBox1.Width <= 3000 || pictureBox1.Height <= 3000)
                    {
                        this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                        zoomIn();
                        this.Cursor = System.Windows.Forms.Cursors.Default;
                    }
                    else
                    {
                        Console.WriteLine(pictureBox1.Image.Width.ToString() + "height: " + pictureBox1.Image.Height.ToString());
                    }
                }
            }
            catch { }
        }
        #endregion
        #region Zoom In Method
        private void toolStripButton21_Click_1(object sender, EventArgs e)
        {
            try {
                // Same as toolStripButton29_Click with a 6000 limit, and without the null-picture
                // check.
                if (pictureBox1.Width <= 6000 || pictureBox1.Height <= 6000)
                {
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    zoomIn();
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                }
                else
                {
                    Console.WriteLine(pictureBox1.Image.Width.ToString() + "height: " + pictureBox1.Image.Height.ToString());
                }
            }
            catch { }
        }
        #endregion
        #region Zoom Out
        private void toolStripButton30_Click(object sender, EventArgs e)
        {
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                if (newImage != null)
                {
                    // The limit is checked against the picture's own pixel size, not the box size,
                    // so it passes for any picture at least 5 pixels wide or tall. The size is
                    // written to the console after every click.
                    if (pictureBox1.Image.Width >= 5 || pictureBox1.Image.Height >= 5)
                    {
                        this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                        zoomOut();
                        this.Cursor = System.Windows.Forms.Cursors.Default;
                    }
                    else
                    {
                    }
                    Console.WriteLine(pictureBox1.Image.Width.ToString() + "height: " + pictureBox1.Image.Height.ToString());

                }
            }
            catch
            {

            }

        }
        #endregion

        #region Toolstrip Button Rotation
        /// <summary>
        /// Checks that a picture is shown before rotating, so rotateClockwise is not reached with
        /// nothing to turn.
        /// </summary>
        private void toolStripButton28_Click(object sender, EventArgs e)
        {
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                if (newImage != null)
                {
                    try
                    {
                        rotateClockwise();
                    }
                    catch { }
                }
            }
            catch { }
        }
        /// <summary>
        /// Same check as toolStripButton28_Click, before an anticlockwise turn.
        /// </summary>
        private void toolStripButton27_Click(object sender, EventArgs e)
        {
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                if (newImage != null)
                {
                    try
                    {
                        rotateAnticlockwise();
                    }
                    catch { }
                }
            }
            catch { }

        }
        #endregion
        #region Printing
        /// <summary>
        /// Shows a print dialog for a document named "fileName" that allows selection and page
        /// ranges. Nothing is printed whatever the result.
        /// </summary>
        public void print()
        {
            try
            {
                PrintDialog Printings = new PrintDialog();
                PrintDocument pd = new PrintDocument();
                pd.DocumentName = "fileName";
                Printings.Document = pd;
                Printings.AllowSelection = true;
                Printings.AllowSomePages = true;
                //Call ShowDialog
                if (Printings.ShowDialog() == DialogResult.OK)
                {
                }
            }
            catch
            { }
        }
        #endregion
        #region Toolstip Button 22 Printing
        /// <summary>
        /// Any result other than Cancel prints right away to the printer chosen in the dialog, with
        /// PrintPage drawing the picture.
        /// </summary>
        private void toolStripButton22_Click(object sender, EventArgs e)
        {
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                PrintDialog Printings = new PrintDialog();
                DialogResult Result = Printings.ShowDialog();
                //Test the result
                if (Result == DialogResult.Cancel) { }
                else
                {
                    PrintDocument pd = new PrintDocument();
                    pd.PrinterSettings = Printings.PrinterSettings;
                    pd.PrintPage += new PrintPageEventHandler(PrintPage);
                    pd.Print();
                }
            }
            catch { }
        }
        /// <summary>
        /// Scales the shown picture to fit inside the page margins without distortion, anchored at
        /// the margins' top-left corner. If the picture is wider in proportion than the margins,
        /// its height is reduced, otherwise its width. Example: a 2000 x 1000 picture (ratio 2) in
        /// 650 x 900 margins (ratio 0.72) becomes 650 x 325. HasMorePages is never set, so one page
        /// is printed.
        /// </summary>
        private void PrintPage(Object o, PrintPageEventArgs e)
        {
            try
            {
                System.Drawing.Image img = pictureBox1.Image;
                System.Drawing.Rectangle m = e.MarginBounds;

                if ((double)img.Width / img.Height > (double)m.Width / m.Height)
                {
                    m.Height = (int)((double)img.Height / img.Width * m.Width);
                }
                else
                {
                    m.Width = (int)((double)img.Width / img.Height * m.Height);
                }
                e.Graphics.DrawImage(img, m);
            }
            catch
            {
            }
        }
#endregion
        #region Button On Sidebar Rotations and Zoom
        /// <summary>
        /// The sidebar buttons call the shared methods without the toolbar's null check. The rotate
        /// ones fail silently when no picture is shown, while zoomIn and zoomOut show their own
        /// message.
        /// </summary>
        private void toolStripButton38_Click(object sender, EventArgs e)
        {
            try
            {
                rotateClockwise();


            }
            catch
            {
            }
        }

        private void toolStripButton39_Click(object sender, EventArgs e)
        {
            try
            {
                rotateAnticlockwise();
            }
            catch { }

        }

        private void toolStripButton40_Click(object sender, EventArgs e)
        {
            try
            {
                zoomIn();
            }
            catch
            {
            }

        }

        private void toolStripButton41_Click(object sender, EventArgs e)
        {
            try
            {
                zoomOut();
            }
            catch { }

        }
        #endregion
        private void toolStripButton31_Click(object sender, EventArgs e)
        {
        }

        private void pictureBox1_Click_1(object sender, EventArgs e)
        {

        }

        #region Toolstrip Button 3 Opened Image
        /// <summary>
        /// Opens a file without resetting the box size or enabling the toolbar, unlike
        /// toolStripButton3_Click.
        /// </summary>
        private void toolStripButton3_Click_1(object sender, EventArgs e)
        {
            try
            {
                openImage();
            }
            catch { }
        }
        #endregion
        #region Tool strip show hide Panels
        private void Home_Click(object sender, EventArgs e)
        {
        }
        #endregion
        #region Collapsed Panel
        private void toolStripButton10_Click_1(object sender, EventArgs e)
        {
        }
        #endregion

        #region Crop Button Event Handling
        /// <summary>
        /// Opens the crop tab, turns off drawing and turns on selection and the Crop button, then
        /// shows cropPanel. The tab is selected by its name, "cropTab", so renaming the tab would
        /// break this silently. ShowSideToolBar also pushes an undo entry here.
        /// </summary>
        private void toolStripButton25_Click(object sender, EventArgs e)
        {
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("cropTab");
                    isCropButton = true;
                    if (isCropButton)
                    {
                        draw = false;
                        Makeselection = true;
                        Crop.Enabled = true;
                        IsCrop = true;
                    }
                    cropPanel.Visible = true;
                }
            }
            catch { }
        }
#endregion
        #region Resize Button Event Handling
        /// <summary>
        /// Opens the resize tab and shows the stored size as width " x " height. With no picture
        /// loaded, it shows a message and opens the file dialog, but the toolbar buttons are not
        /// enabled.
        /// </summary>
        private void toolStripButton26_Click(object sender, EventArgs e)
        {
            try
            {
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("resizeTab");
                    OrigImageSizeTxt.Text = GAimg.GAWidth + " x " + GAimg.GAHeight;
                }
                else
                {
                    MessageBox.Show("Please Select Image");
                    openImage();
                }
            }
            catch { }
        }
        #endregion

        #region Show,Hide Sidebar
        /// <summary>
        /// Pushes a clone of the shown picture (null if none) every time it is called, so each crop
        /// or resize tab opening adds an undo point. It then expands Panel2 if it is collapsed.
        /// </summary>
        private void ShowSideToolBar()
        {
            try
            {
                undoList.Push((Image)pictureBox1.Image?.Clone());
                if (splitContainer1.Panel2Collapsed==true)
                    splitContainer1.Panel2Collapsed = false;
            }
            catch
            { }

        }
        /// <summary>
        /// Collapses Panel2 only if it is showing. Unlike ShowSideToolBar, it pushes no undo entry.
        /// </summary>
        private void HideSideToolBar()
        {
            try
            {
                if (splitContainer1.Panel2Collapsed==false)
                    splitContainer1.Panel2Collapsed = true;
            }
            catch
            { }
        }
        #endregion 
    }
}

/*
 * Holds Form1's event handlers for image effects, mouse selection, undo, window controls, help
 * links and the update check. newImage is the working bitmap and pictureBox1.Image is what is
 * shown. Most edits push the shown image onto undoList first, and Ctrl+Z pops it back into both. A
 * drag runs through MouseDown, MouseMove and Paint, which draw the box, and then MouseUp, which
 * turns it into a bitmap selection through ToBitmapPixel for Crop and red-eye removal.
 * ToBitmapPixel reads the SizeMode that the view menu handlers set, and most handlers swallow
 * their exceptions in an empty catch.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using paintWindow.Antivirus;
using paintWindow.Connection;
using paintWindow.ApplicationRequirement;
using paintWindow.Windows;
using paintWindow.Logs;

namespace paintWindow
{
    public partial class Form1
    {
        #region Aqua / SunGlow Events

        /// <summary>
        /// Raises or lowers contrast around mid-grey, in place, on newImage. The input is clamped
        /// to -100..100 and turned into the factor ((100 + c) / 100)², so -100 gives 0, 0 gives 1
        /// and 100 gives 4. Each channel is scaled to 0..1, moved so 0.5 is the centre, multiplied,
        /// moved back, scaled to 0..255 and clamped. Alpha is always written as 255.
        /// </summary>
        public void SetaquaContrast(double contrast)
        {
            try
            {
                // The local refers to newImage itself rather than to a copy, so the pixels are
                // rewritten in place and newImage keeps the result.
                Bitmap bitmap = newImage;
                // Aqua_Click passes 125.65, which this clamps to 100, so the factor there is (200
                // / 100)² = 4.
                if (contrast < -100) contrast = -100;
                if (contrast > 100) contrast = 100;
                contrast = (100.0 + contrast) / 100.0;
                contrast *= contrast;
                for (int x = 0; x < bitmap.Width; x++)
                {
                    for (int y = 0; y < bitmap.Height; y++)
                    {
                        Color c = bitmap.GetPixel(x, y);
                        double pR = c.R / 255.0;
                        // With factor 4, R = 100 gives (100/255 − 0.5) × 4 + 0.5 = 0.0686, times
                        // 255 is 17.5, and the byte cast truncates it to 17. R = 160 reaches 257.3
                        // and clamps to 255.
                        pR -= 0.5; pR *= contrast; pR += 0.5; pR *= 255;
                        if (pR < 0) pR = 0; if (pR > 255) pR = 255;
                        double pG = c.G / 255.0;
                        pG -= 0.5; pG *= contrast; pG += 0.5; pG *= 255;
                        if (pG < 0) pG = 0; if (pG > 255) pG = 255;
                        double pB = c.B / 255.0;
                        pB -= 0.5; pB *= contrast; pB += 0.5; pB *= 255;
                        if (pB < 0) pB = 0; if (pB > 255) pB = 255;
                        // GetPixel and SetPixel run once per pixel, so large images take a while;
                        // the callers set the wait cursor around this call.
                        bitmap.SetPixel(x, y, System.Drawing.Color.FromArgb(255, (byte)pR, (byte)pG, (byte)pB));
                    }
                }
                // This line is reached only when no exception occurs, because an exception goes
                // straight to the empty catch. The caller sets the cursor back to default in
                // either case.
                this.Cursor = Cursors.Default;
                pictureBox1.Image = bitmap;
            }
            catch { }
        }

        private void Aqua_Click(object sender, EventArgs e)
        {
            try
            {
                // The snapshot is pushed on every click, even when newImage is null or the click
                // only clears the flag. If nothing is shown, ?. pushes null, and a later Ctrl+Z
                // would put null back into the picture and into newImage.
                undoList.Push((Image)pictureBox1.Image?.Clone());
                if (newImage != null)
                {
                    // The flag only decides whether the next click applies the effect. Clearing it
                    // leaves the pixels as they are, so only undo brings back the earlier image.
                    if (!isAqua)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        SetaquaContrast(125.65);
                        this.Cursor = Cursors.Default;
                        isAqua = true;
                    }
                    else
                    {
                        isAqua = false;
                    }
                }
            }
            catch { }
        }

        private void SunGlow_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push((Image)pictureBox1.Image?.Clone());
                if (newImage != null)
                {
                    if (!isSunGlow)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        // The flag handling and the undo push follow the same steps as Aqua_Click.
                        setinvert();
                        this.Cursor = Cursors.Default;
                        isSunGlow = true;
                    }
                    else
                    {
                        isSunGlow = false;
                    }
                }
            }
            catch { }
        }

        #endregion

        #region Filter Events

        /// <summary>
        /// Shows a resized image when preview is true, and otherwise stores it in resultBitmap. It
        /// returns early when previewBitmap is null, even when preview is false and only
        /// originalBitmap would be read.
        /// </summary>
        private void ApplyPredefinedSize(bool preview)
        {
            try
            {
                if (previewBitmap == null) return;

                Bitmap bitmap = null;
                Bitmap bitmap2 = null;

                if (preview) bitmap = previewBitmap;
                else bitmap = originalBitmap;

                if (bitmap != null)
                {
                    // An index of -1 or above 5 matches no case, so bitmap2 stays null and nothing
                    // changes.
                    switch (PredefinedSizeCombo.SelectedIndex)
                    {
                        // Only cases 0 and 5 produce an image. Case 0 gives the source bitmap at
                        // the size of the picture box, and case 5 copies the displayed image. Cases
                        // 1 to 4 only set the GAimg size.
                        case 0:
                            GAimg.GAWidth = 1024;
                            GAimg.GAHeight = 768;
                            // The Bitmap(Image, width, height) constructor redraws the source at
                            // the picture box's current size, so the result follows the control
                            // and not the 1024×768 set just above.
                            bitmap2 = new Bitmap(bitmap, pictureBox1.Width, pictureBox1.Height);
                            break;
                        case 1:
                            GAimg.GAWidth = 800;
                            GAimg.GAHeight = 600;
                            break;
                        case 2:
                            GAimg.GAWidth = 640;
                            GAimg.GAHeight = 480;
                            break;
                        case 3:
                            GAimg.GAWidth = 448;
                            GAimg.GAHeight = 336;
                            break;
                        case 4:
                            GAimg.GAWidth = 314;
                            GAimg.GAHeight = 235;
                            break;
                        case 5:
                            GAimg.GAWidth = 160;
                            GAimg.GAHeight = 160;
                            // This copies whatever pictureBox1 shows, not the bitmap chosen from
                            // the preview flag.
                            bitmap2 = new Bitmap(pictureBox1.Image);
                            break;
                    }
                }

                if (bitmap2 != null)
                {
                    if (preview) pictureBox1.Image = bitmap2;
                    else resultBitmap = bitmap2;
                }
            }
            catch { }
        }

        /// <summary>
        /// Runs the DoG filter named by the selected combo text on the preview or the original
        /// bitmap. The result either replaces the shown image or becomes resultBitmap.
        /// </summary>
        private void ApplyEdgeDetection(bool preview)
        {
            try
            {
                if (previewBitmap == null || cmbgEdgeDetection.SelectedIndex == -1) return;

                Bitmap bitmap = null;
                Bitmap bitmap2 = null;

                if (preview) bitmap = previewBitmap;
                else bitmap = originalBitmap;

                if (bitmap != null)
                {
                    // Matching goes by the exact item text, so text that matches none of these
                    // leaves bitmap2 null and the image unchanged. The "Invert" items pass true,
                    // true, 0, and the bias items pass true, false and the number in their label.
                    if (cmbgEdgeDetection.SelectedItem.ToString() == "None")
                        bitmap2 = bitmap;
                    else if (cmbgEdgeDetection.SelectedItem.ToString() == "DoG Type 1")
                        bitmap2 = System.Drawing.ExtBitmap.DifferenceOfGaussians3x5Type1(bitmap, false, false, 0);
                    else if (cmbgEdgeDetection.SelectedItem.ToString() == "DoG Type 2")
                        bitmap2 = System.Drawing.ExtBitmap.DifferenceOfGaussians3x5Type2(bitmap, false, false, 0);
                    else if (cmbgEdgeDetection.SelectedItem.ToString() == "DoG Type 1 - Invert")
                        bitmap2 = System.Drawing.ExtBitmap.DifferenceOfGaussians3x5Type1(bitmap, true, true, 0);
                    else if (cmbgEdgeDetection.SelectedItem.ToString() == "DoG Type 2 - Invert")
                        bitmap2 = System.Drawing.ExtBitmap.DifferenceOfGaussians3x5Type2(bitmap, true, true, 0);
                    else if (cmbgEdgeDetection.SelectedItem.ToString() == "DoG Type 1 - 128 Bias")
                        bitmap2 = System.Drawing.ExtBitmap.DifferenceOfGaussians3x5Type1(bitmap, true, false, 128);
                    else if (cmbgEdgeDetection.SelectedItem.ToString() == "DoG Type 2 - 96 Bias")
                        bitmap2 = System.Drawing.ExtBitmap.DifferenceOfGaussians3x5Type2(bitmap, true, false, 96);
                }

                if (bitmap2 != null)
                {
                    if (preview) pictureBox1.Image = bitmap2;
                    else resultBitmap = bitmap2;
                }
            }
            catch { }
        }

        /// <summary>
        /// Opens the side toolbar on its colour tab only when an image is loaded.
        /// </summary>
        private void GaussiaonBar_Click(object sender, EventArgs e)
        {
            try
            {
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("colorTab");
                }
            }
            catch { }
        }

        private void cmbgEdgeDetection_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // The shown image is pushed as it is, without a clone. ApplyEdgeDetection puts a
                // new bitmap in its place, so the pushed one still holds the earlier pixels.
                undoList.Push(pictureBox1.Image);
                ApplyEdgeDetection(true);
            }
            catch { }
        }

        #endregion

        #region Misc Events

        // Text, crop and red eye share the mouse on the picture: a click places the text, and a
        // drag selects a rectangle while Makeselection (crop) or isredEye is on.
        private void pictureBox1_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                // dragStart stays in control coordinates for drawing the box, while the bitmap
                // pixel under the press is kept separately.
                dragStart = e.Location;
                // ToBitmapPixel throws when no image is shown, and the empty catch then leaves the
                // earlier values in place.
                Point p = ToBitmapPixel(e.Location);
                x = p.X;
                y = p.Y;
            }
            catch { }
        }

        private void pictureBox1_MouseMove(object sender, MouseEventArgs e)
        {
            try
            {
                if (e.Button == MouseButtons.Left && (Makeselection || isredEye))
                {
                    // Taking the min and max of both corners keeps the width and height
                    // non-negative whichever way the mouse is dragged. The box stays in control
                    // coordinates because Paint draws it there.
                    dragBox = Rectangle.FromLTRB(Math.Min(dragStart.X, e.X), Math.Min(dragStart.Y, e.Y), Math.Max(dragStart.X, e.X), Math.Max(dragStart.Y, e.Y));
                    pictureBox1.Invalidate();
                }
            }
            catch { }
        }

        private void pictureBox1_MouseUp(object sender, MouseEventArgs e)
        {
            try
            {
                if (Makeselection || isredEye)
                {
                    // The selection holds both end pixels and is clipped to the bitmap.
                    Point p = ToBitmapPixel(dragStart), q = ToBitmapPixel(e.Location);
                    // For example, a drag from pixel (10, 20) to (12, 25) gives FromLTRB(10, 20,
                    // 13, 26), a 3×6 rectangle. A drag that lies wholly outside the bitmap gives
                    // Rectangle.Empty. The points are mapped using pictureBox1.Image, but the
                    // result is clipped to newImage's size.
                    selection = Rectangle.Intersect(new Rectangle(Point.Empty, newImage.Size),
                        Rectangle.FromLTRB(Math.Min(p.X, q.X), Math.Min(p.Y, q.Y), Math.Max(p.X, q.X) + 1, Math.Max(p.Y, q.Y) + 1));
                    if (isredEye)
                    {
                        // RemoveRedEye works on newImage and the selection, and the picture is
                        // then pointed back at newImage. Clearing dragBox stops Paint from drawing
                        // the box; selection keeps its value.
                        RemoveRedEye(newImage, selection);
                        dragBox = Rectangle.Empty;
                        pictureBox1.Image = newImage;
                        pictureBox1.Invalidate();
                    }
                }
            }
            catch { }
        }

        // Cuts newImage to the rectangle dragged on the picture (crop's button, which toolStripButton25 enables).
        private void Crop_Click(object sender, EventArgs e)
        {
            try
            {
                // Clone runs before anything is pushed or replaced, so if it throws, the undo
                // stack, newImage and the picture all stay as they were.
                Bitmap cropped = newImage.Clone(selection, newImage.PixelFormat);
                undoList.Push(pictureBox1.Image);
                newImage = cropped;
                pictureBox1.Image = newImage;
                // Clearing both rectangles stops a second click from cropping again with the old
                // selection and hides the drawn box.
                selection = dragBox = Rectangle.Empty;
            }
            catch { }
        }

        // Maps a point on pictureBox1 to the pixel of its image shown there, for each SizeMode.
        private Point ToBitmapPixel(Point p)
        {
            // With no image shown, Image.Size throws, and the callers' catch blocks absorb it. A
            // box of zero width or height divides by zero in the stretch case.
            Size box = pictureBox1.ClientSize, image = pictureBox1.Image.Size;
            switch (pictureBox1.SizeMode)
            {
                case PictureBoxSizeMode.StretchImage:
                    // Integer arithmetic: with a 400×300 box and an 800×600 image, point (100, 75)
                    // maps to (200, 150).
                    return new Point(p.X * image.Width / box.Width, p.Y * image.Height / box.Height);
                case PictureBoxSizeMode.Zoom:
                    // The image is scaled to fit and centred, leaving bands on two sides.
                    float scale = Math.Min((float)box.Width / image.Width, (float)box.Height / image.Height);
                    return new Point((int)Math.Floor((p.X - (box.Width - image.Width * scale) / 2) / scale),
                        (int)Math.Floor((p.Y - (box.Height - image.Height * scale) / 2) / scale));
                default:
                    // AutoSize and Normal show the image at 1:1 from the top-left corner, so the
                    // point is returned unchanged; every other mode also takes this branch.
                    return p;
            }
        }

        private void pictureBox1_Paint(object sender, PaintEventArgs e)
        {
            try
            {
                // An empty or zero-width box is skipped, which is how clearing dragBox hides the
                // rectangle.
                if (dragBox.Width > 0 && dragBox.Height > 0) ControlPaint.DrawFocusRectangle(e.Graphics, dragBox);
            }
            catch { }
        }

        private void closeButton_Click(object sender, EventArgs e) { }
        private void toolStrip1_ItemClicked(object sender, ToolStripItemClickedEventArgs e) { }
        /// <summary>
        /// Only clears the red-eye flag, so later drags no longer draw a box or change pixels,
        /// unless crop selection is on.
        /// </summary>
        private void RedEyeRemove_Click(object sender, EventArgs e) { isredEye = false; }
        private void ColorBalApply_Click(object sender, EventArgs e)
        {
            // Shows a confirmation only and changes no state.
            MessageBox.Show("Setting Applied.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }

        private void hueSlider_Scroll(object sender, EventArgs e)
        {
            try
            {
                if (newImage != null)
                {
                    this.Cursor = Cursors.WaitCursor;
                    float degrees = hueSlider.Value;
                    // Each scroll starts again from newImage, so hue shifts replace each other
                    // rather than adding up. The result goes to modifiedImage, and newImage is
                    // left unchanged.
                    modifiedImage = ColorSpace.Hue(newImage, degrees);
                    hueTextBox.Text = degrees.ToString();
                    pictureBox1.Image = modifiedImage;
                    // Refresh paints at once instead of waiting, so the picture keeps up while the
                    // slider is dragged.
                    pictureBox1.Refresh();
                    this.Cursor = Cursors.Default;
                }
            }
            catch { }
        }

        // Close / minimize buttons
        private void button5_Click(object sender, EventArgs e) { this.Close(); }
        private void button4_Click_1(object sender, EventArgs e)
        {
            try { this.WindowState = FormWindowState.Minimized; }
            catch { }
        }

        // Ctrl+Z undo for the image
        private void Form1_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.Z && e.Control)
                {
                    if (undoList.Count != 0)
                    {
                        // An empty stack is checked first, so Ctrl+Z with no history does nothing.
                        pictureBox1.Image = undoList.Pop();
                        // What Save writes and the next edit starts from goes back too.
                        newImage = (Bitmap)pictureBox1.Image;
                        pictureBox1.Invalidate();
                        pictureBox1.Refresh();
                    }
                }
            }
            catch { }
        }

        // Text undo tracking
        private void toolStripTextBox2_TextChanged(object sender, EventArgs e)
        {
            // Every change, including one made by the undo below, pushes the whole text. The stack
            // is shared with textBox1_TextChanged, so entries from both boxes are mixed together.
            try { textUndoList.Push(toolStripTextBox2.Text); }
            catch { }
        }

        private void toolStripTextBox2_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.Z && e.Control)
                {
                    // The top is the text as it stands; the one below it is put back, and
                    // TextChanged pushes it again as the text that stands. An empty stack throws
                    // here and the catch swallows it.
                    textUndoList.Pop();
                    toolStripTextBox2.Text = textUndoList.Pop();
                }
            }
            catch { }
        }

        private void textBox1_TextChanged(object sender, EventArgs e)
        {
            try
            {
                // Empty text skips everything, so textToDraw keeps its last non-empty value.
                if (!String.IsNullOrEmpty(textBox1.Text))
                {
                    textBox1.SelectionLength = textBox1.Text.Length;
                    textToDraw = textBox1.Text;
                    // Setting SelectionStart to the end leaves the caret there, and ScrollToCaret
                    // keeps the end of long text in view.
                    textBox1.SelectionStart = textBox1.TextLength;
                    textBox1.ScrollToCaret();
                    textUndoList.Push(textBox1.Text);
                    // newImage is replaced with a copy of whatever is shown each time the text
                    // changes.
                    newImage = new Bitmap(pictureBox1.Image);
                }
            }
            catch { }
        }

        private void toolStripTextBox2_Click_1(object sender, EventArgs e) { }

        // Open activation
        private void activateBtn_Click(object sender, EventArgs e)
        {
            try
            {
                // The main form is hidden rather than closed, so FormClosing and its exit prompt
                // do not run here.
                ActivationForm oForm = new ActivationForm();
                oForm.Show();
                this.Hide();
            }
            catch { }
        }

        // Drag window with the mouse
        private void mainForm_MouseDown(object sender, MouseEventArgs e)
        {
            try
            {
                if (e.Button == MouseButtons.Left)
                {
                    // Releasing the mouse capture that the press took lets the window manager take
                    // over the drag.
                    Form1.ReleaseCapture();
                    // The system treats the press as a click on the title bar and moves the window.
                    Form1.SendMessage(this.Handle, ActivationForm.WM_NCLBUTTONDOWN, ActivationForm.HT_CAPTION, 0);
                }
            }
            catch { }
        }

        private void lblHomeMessageDescription1_Click(object sender, EventArgs e) { }

        // Support
        private void button1_Click_1(object sender, EventArgs e)
        {
            try
            {
                // The connection is checked before the page is opened, so an offline user only
                // gets the message box.
                if (!Internet_WebRequest.CheckInternet())
                    MessageBox.Show(this, "Please Check your internet connection and try again.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                else
                    ApplicationRequirement.Desktop.Open(ExternalUrls.Support);
            }
            catch { }
        }

        // Live chat
        private void chatNow_Click(object sender, EventArgs e)
        {
            try
            {
                ApplicationRequirement.Desktop.Open(ExternalUrls.LiveChatURL);
            }
            catch { }
        }

        // Exit confirmation
        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            try
            {
                // Every close, including button5's Close, passes through this prompt; only Yes
                // lets the form close.
                DialogResult dialogResult = MessageBox.Show("Are you sure you want to exit?", Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                if (dialogResult == DialogResult.Yes) e.Cancel = false;
                else { e.Cancel = true; return; }
            }
            catch { }
        }

        private void buttonAbout_Click(object sender, EventArgs e)
        {
            try
            {
                about about = new about(lblHomeMessageDescription2.Text.Trim());
                about.ShowDialog();
            }
            catch { }
        }

        // Check for software update
        private void buttonUpdate_Click(object sender, EventArgs e)
        {
            try
            {
                // The check runs on a worker thread so the network calls and the five-second sleep
                // do not block the UI. Because of this, checkUpdate must reach controls through
                // Invoke.
                Thread checkUpdateThread = new Thread(() => { checkUpdate(1); });
                checkUpdateThread.Start();
            }
            catch
            {
                // Only a failure to create or start the thread lands here. Errors inside
                // checkUpdate are handled by its own catch.
                labelcheckupdate.Visible = false;
                Application.EnableVisualStyles();
                Application.DoEvents();
                buttonUpdate.Enabled = true;
            }
        }

        /// <summary>
        /// type 1 is the manual check from buttonUpdate: it disables the buttons and reports both
        /// offline and "no update". With any other type, the update prompt is the only message
        /// shown.
        /// </summary>
        public void checkUpdate(int type)
        {
            try
            {
                if (type == 1)
                {
                    // Each control change goes through Invoke because this method runs off the UI
                    // thread.
                    labelcheckupdate.Invoke((Action)(() => labelcheckupdate.Visible = true));
                    buttonUpdate.Invoke((Action)(() => buttonUpdate.Enabled = false));
                    buttonUpdate.Invoke((Action)(() => buttonUpdate.Cursor = Cursors.Default));
                    activateBtn.Invoke((Action)(() => activateBtn.Enabled = false));
                    activateBtn.Invoke((Action)(() => activateBtn.Cursor = Cursors.Default));
                    Application.EnableVisualStyles();
                    Application.DoEvents();
                }

                if (!Internet_WebRequest.CheckInternet())
                {
                    if (type == 1)
                        MessageBox.Show(this, "Please check your internet connection and try again.", "LansaTia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                else
                {
                    System.Data.SQLite.SQLiteDataReader reader = _SQLiteProcess.Selectsetting1();
                    // If the settings query returns more than one row, the last row's Softversion
                    // is the one kept.
                    while (reader.Read()) { installedVersion = Convert.ToDouble(reader["Softversion"]); }
                    reader.Close();

                    string result = Internet_WebRequest.GetWebRequest(string.Format(ExternalUrls.UpdateVersion));
                    string ret = Application_Activation.ReturnResponseDays1(result)[0].ToString();

                    string[] versionParts = null;
                    double latestVersion = 1;
                    // Expects the version as the text after the first '-' in the first
                    // comma-separated field. For example, "x-2.1,..." gives 2.1. If that part is
                    // missing or not a number, latestVersion stays 1.
                    string[] fields = ret.Split(',');
                    if (fields != null) versionParts = fields[0].Split('-');
                    if (versionParts != null) { if (versionParts.Length > 0) { try { latestVersion = Convert.ToDouble(versionParts[1]); } catch { } } }

                    // The worker thread waits five seconds here before comparing versions.
                    Thread.Sleep(5000);

                    // If the remote version could not be parsed, latestVersion stays 1, so an
                    // installed version of 1 or higher never shows the update prompt.
                    if (latestVersion > installedVersion)
                    {
                        update = true;
                        DialogResult result2 = MessageBox.Show("New software update available now. Do you want to update your software with new features?", "LansaTia Image Editor", MessageBoxButtons.YesNo);
                        if (result2 == DialogResult.Yes)
                        {
                            Windows.Updateversions oForm = new Windows.Updateversions("Software", latestVersion.ToString());
                            oForm.ShowDialog();
                        }
                    }
                    if (type == 1)
                    {
                        // When update is true, the "No update" branch is skipped for this and any
                        // later manual check while the flag stays set.
                        if (!update)
                        {
                            labelcheckupdate.Invoke((Action)(() => labelcheckupdate.Visible = false));
                            buttonUpdate.Invoke((Action)(() => buttonUpdate.Enabled = true));
                            buttonUpdate.Invoke((Action)(() => buttonUpdate.Cursor = Cursors.Hand));
                            activateBtn.Invoke((Action)(() => activateBtn.Enabled = true));
                            activateBtn.Invoke((Action)(() => activateBtn.Cursor = Cursors.Hand));
                            MessageBox.Show("No update available!", "LansaTia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                    }
                }
                // Restores the controls on both the online and the offline path; an error restores
                // them in the catch below.
                labelcheckupdate.Invoke((Action)(() => labelcheckupdate.Visible = false));
                buttonUpdate.Invoke((Action)(() => buttonUpdate.Enabled = true));
                buttonUpdate.Invoke((Action)(() => buttonUpdate.Cursor = Cursors.Hand));
                activateBtn.Invoke((Action)(() => activateBtn.Enabled = true));
                activateBtn.Invoke((Action)(() => activateBtn.Cursor = Cursors.Hand));
            }
            catch (Exception ex)
            {
                // The message is appended directly after the method name, with no separator.
                ErrorLog.CreateLogFile("Form1-checkUpdate" + ex.Message);
                try
                {
                    // All controls are restored in a single Invoke. If that call fails, for
                    // example because the form is gone, the inner catch returns quietly.
                    Invoke((Action)(() => { labelcheckupdate.Visible = false; buttonUpdate.Enabled = activateBtn.Enabled = true; buttonUpdate.Cursor = activateBtn.Cursor = Cursors.Hand; }));
                    if (type == 1)
                        MessageBox.Show(this, "Unable to check for update. Please try again later.", "LansaTia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                catch (Exception) { return; }
            }
        }

        // Manual color apply button
        private void buttonColorApply_Click(object sender, EventArgs e)
        {
            try
            {
                pictureBox1.Image = newImage;
                // Conversion runs field by field, so text that fails to convert stops the method
                // there. Fields already applied stay set, and the confirmation is skipped.
                red.Value = Convert.ToInt32(textBoxred.Text);
                green.Value = Convert.ToInt32(textBoxgreen.Text);
                blue.Value = Convert.ToInt32(textBoxblue.Text);
                alpha.Value = Convert.ToInt32(textBoxalfa.Text);
                // Only red, green and blue are used, so paintColor is always opaque whatever alpha
                // shows.
                paintColor = System.Drawing.Color.FromArgb(red.Value, green.Value, blue.Value);
                pictureBox3.BackColor = paintColor;
                MessageBox.Show("Color Applied.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            catch { }
        }

        #endregion

        #region Image View Mode

        private void normalToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // Scrolling back to the origin before changing the size mode keeps the box at (1,
                // 1) lined up with the panel's top-left corner.
                panelpicturebox.VerticalScroll.Value = 1;
                panelpicturebox.HorizontalScroll.Value = 1;
                panelpicturebox.Update(); panelpicturebox.Refresh();
                panelpicturebox.Controls.Add(pictureBox1);
                pictureBox1.Refresh();
                pictureBox1.Location = new System.Drawing.Point(1, 1);
                // AutoSize sizes the box to the image at 1:1, which is the case ToBitmapPixel
                // returns points for unchanged.
                pictureBox1.SizeMode = PictureBoxSizeMode.AutoSize;
                panelpicturebox.Update(); pictureBox1.Refresh(); panelpicturebox.Refresh();
            }
            catch { }
        }

        private void stretchToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                panelpicturebox.VerticalScroll.Value = 1;
                panelpicturebox.HorizontalScroll.Value = 1;
                panelpicturebox.Update(); panelpicturebox.Refresh();
                panelpicturebox.Controls.Add(pictureBox1);
                pictureBox1.Refresh();
                pictureBox1.Location = new System.Drawing.Point(1, 1);
                // In stretch mode ToBitmapPixel scales each axis separately.
                pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage;
                panelpicturebox.Update(); pictureBox1.Refresh(); panelpicturebox.Refresh();
            }
            catch { }
        }

        private void zoomToolStripMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                panelpicturebox.VerticalScroll.Value = 1;
                panelpicturebox.HorizontalScroll.Value = 1;
                panelpicturebox.Update(); panelpicturebox.Refresh();
                panelpicturebox.Controls.Add(pictureBox1);
                pictureBox1.Refresh();
                panelpicturebox.Controls.Add(pictureBox1);
                pictureBox1.Location = new System.Drawing.Point(1, 1);
                // In zoom mode ToBitmapPixel takes away the centring bands before scaling.
                pictureBox1.SizeMode = PictureBoxSizeMode.Zoom;
                panelpicturebox.Update(); pictureBox1.Refresh(); panelpicturebox.Refresh();
            }
            catch { }
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            // components holds what the designer created. It is disposed only on an explicit
            // Dispose, not when called from a finalizer, and the base class then disposes the
            // controls.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}

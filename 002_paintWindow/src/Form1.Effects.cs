/*
 * Image effects and resize settings for the editor form, all working on shared form state:
 * newImage is the working bitmap, pictureBox1 shows the current result, modifiedImage holds a
 * slider preview, and undoList receives an image before most changes. Slider handlers
 * (temperature, tint, saturation) rebuild a preview from newImage on every move and show it. The
 * matching Apply buttons push newImage onto undoList and then make modifiedImage the new working
 * image. Toggle buttons (invert, gamma, vintage, blueify) rewrite newImage's pixels in place and
 * track their state in a bool flag. Resize controls only write a target size into GAimg, and the
 * OK button builds the scaled bitmap. Most handlers wrap their work in a try/catch that swallows
 * every exception, so a failure partway through leaves whatever was already changed.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;
using System.Data.SQLite;
using System.Management;
namespace paintWindow
{
    public partial class Form1 : Form
    {
      
        /// <summary>
        /// Needs a displayed image and a working newImage. A clone is pushed onto undoList because
        /// the border is drawn into pictureBox1.Image itself, so pushing the same object would let
        /// the undo entry change along with the picture.
        /// </summary>
        private void toolStripButton32_Click(object sender, EventArgs e)//border button
        {
           
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                undoList.Push((Image)pictureBox1.Image?.Clone()); //Saves the most recent command
                if (newImage != null)
                {
                    SideTabControl.SelectTab("colorTab"); //Color Tab is opened when border button is clicked
                    ShowSideToolBar();
                    if (paintColor.R >= 0 && paintColor.G >= 0 && paintColor.B >= 0)
                    {
                        // The border uses paintColor, the colour last picked in the palette, and a
                        // 20-pixel pen.
                        using (Graphics g = Graphics.FromImage(pictureBox1.Image))
                            DrawBitmapWithBorder((Bitmap)pictureBox1.Image, new Point(0, 0), g, paintColor, 20f); //Color is selected within the palette
                    }

                    else
                    {
                        SideTabControl.SelectTab("colorTab");

                    }

                }
            }

            catch
            {

            }
        }
        //Function to draw border
        private void DrawBitmapWithBorder(Bitmap bmp, Point pos, Graphics g, Color Framecolor, float BorderThickness)
        {
              // Draws straight onto the image shown in pictureBox1. GDI+ centres a pen on the path
              // it draws, so with the rectangle at 0,0 to Width-1,Height-1 and a 20-pixel pen,
              // about 10 pixels of colour land inside each edge and the rest falls outside the
              // bitmap.
              try
                {
                    System.Drawing.Image image2 = pictureBox1 .Image ;
                System.Drawing.Graphics graph = System.Drawing.Graphics.FromImage(image2);  
                Pen frame = new Pen(Framecolor, BorderThickness);// A uniform color is selected for the rectangle of the picture in the machine
                graph.DrawRectangle(frame, 0, 0 , image2 .Width -1, image2 .Height -1 );
                graph.Dispose();
                frame.Dispose();
                pictureBox1.Image = image2;
                    // newImage is pointed at the bordered bitmap, so later effects start from the
                    // image with its border.
                    newImage = (Bitmap)pictureBox1.Image;

                }
                catch
                {

                }  
        }

        #region controls

        #region Toolstrip
        private void toolStripTextBox2_Click(object sender, EventArgs e)
        {
         
        }

        private void toolStripLabel3_Click(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Unlike the border and invert handlers, this pushes the displayed image object itself
        /// onto undoList, not a clone.
        /// </summary>
        private void toolStripButton33_Click(object sender, EventArgs e)//flip horizontal
        {
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    try
                    {
                        flipHorizantal();//flip the image horizontally
                    }
                    catch
                    {

                    }
                }
            }
            catch
            {

            }
        }
        /// <summary>
        /// Same flow as the horizontal flip: it needs an image, pushes the displayed image object
        /// itself, and flips only when newImage is set.
        /// </summary>
        private void toolStripButton34_Click(object sender, EventArgs e)//flip vertical
        {
            try
            {
                if (pictureBox1.Image == null)
                {
                    MessageBox.Show("Please select Image.");
                    return;
                }
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    try
                    {
                        flipVertical();//function to flip the image vertically
                    }
                    catch
                    {

                    }
                }
            }
            catch
            {

            }
        }


     

        private void toolStripButton19_Click_1(object sender, EventArgs e)
        {

        }
        #endregion

        #region other
        private void toolStripComboBox6_Click(object sender, EventArgs e)
        {

        }
        #endregion
        #region brightness
        /// <summary>
        /// Created once with the form and replaced each time toolStripButton35 is clicked.
        /// </summary>
        ImageProcess imgProcess = new ImageProcess();
        /// <summary>
        /// Invalidate only queues a repaint, so the wait cursor is switched back to Default almost
        /// at once.
        /// </summary>
        private void toolStripButton35_Click(object sender, EventArgs e)
        {
            try
            {
                imgProcess = new ImageProcess();
                this.Cursor = Cursors.WaitCursor;
                this.Invalidate();
                this.Cursor = Cursors.Default;
            }
            catch
            {

            }
        }

        /// <summary>
        /// Runs on every brightness track bar scroll. It always starts from newImage and never from
        /// the picture on screen, so repeated moves do not add up. Each slider position is applied
        /// to the same base.
        /// </summary>
        public void brightnessSet()//function to modify the brightness level dynamically
        {
            try
            {
                // If newImage is null, the text box is left alone and pImg.Width further down
                // throws. The catch then leaves the picture unchanged.
                if (newImage != null)
                {
                    DomainUpDownBrightness.Text = TrackBarBrightness.Value.ToString();
                }
                else
                {

                }
                // In the last ColorMatrix row, the first three entries are offsets on a 0 to 1
                // scale. Slider value 50 gives 0.5, which adds about 127 to every channel. A pixel
                // of (100, 150, 200) then becomes (227, 255, 255), because channels clamp at 255.
                float brightness = TrackBarBrightness.Value * 0.01f;
                float[][] brightnessMatrix = new float[][] {
        new float[] {1.0f  ,0.0f ,0.0f ,0.0f, 0.0f},// the matrix is set gievn that each color of the image is measured by an incremental 
                                                      // of the brightness defined by the user via range bar. 
        new float[] {0.0f,1.0f ,0.0f ,0.0f ,0.0f},
        new float[] {0.0f ,0.0f ,1.0f ,0.0f ,0.0f},
        new float[] {0.0f ,0.0f ,0.0f ,1.0f ,0.0f},
        new float[] {brightness ,brightness ,brightness ,0.0f ,1}
        };// Each Color is increased by the level of brightness defined by the user

                //the matrix that is defined above is then applied on a variable of the type ColormatrixClass
                ColorMatrix brightnessColorMatrix = new ColorMatrix(brightnessMatrix);
                //the attributes of the color matrix are stored in a variable of the type ImageAttributes
                ImageAttributes attributes = new ImageAttributes();
                // ColorAdjustType.Bitmap limits the matrix to bitmap drawing done with these
                // attributes.
                attributes.SetColorMatrix(brightnessColorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                ///this is repeated for the Original image and the Processed Image
                System.Drawing.Image pImg = newImage;
                System.Drawing.Graphics graphics = null;
                // The result goes into a new bitmap of the same size, so newImage keeps its
                // pixels. The brightness result is only displayed. It is not stored in newImage or
                // modifiedImage.
                System.Drawing.Bitmap bmpDestination = new System.Drawing.Bitmap(pImg.Width, pImg.Height);
                graphics = System.Drawing.Graphics.FromImage(bmpDestination);
                graphics.DrawImage(pImg, new Rectangle(0, 0, bmpDestination.Width + 1, bmpDestination.Height + 1),
                                            0, 0, bmpDestination.Width + 1, bmpDestination.Height + 1, GraphicsUnit.Pixel, attributes);
                // Only the Graphics and the attributes are released. The new bitmap stays alive
                // because it becomes the displayed image.
                graphics.Dispose();
                attributes.Dispose();
                // Then the image size is set by the size of the original image and the color adjustments are applied using the obtained matrix attributes
                pictureBox1.Image = bmpDestination;
            }
            catch
            {
            }

        }
        #endregion
        #region Despeckle
        #endregion
        #region Resize
        /// <summary>
        /// Every scroll step runs brightnessSet, which redraws the whole image each time.
        /// </summary>
        private void trackBar1_Scroll_1(object sender, EventArgs e)
        {
                try
                {
                    brightnessSet();
                }
                catch
                {
                }
        }
        #endregion
        #region Crop
        private void toolStripButton17_Click_1(object sender, EventArgs e)
        {

        }

        private void toolStripButton23_Click(object sender, EventArgs e)
        {

        }
        #endregion
        #region servers database group

        private void toolStripButton4_Click_1(object sender, EventArgs e)
        {
            
        }

        #endregion Servers Database

        #region others

        private void Select_Click(object sender, EventArgs e)
        {
           

        }

       

        private void panelHide_Click(object sender, EventArgs e)
        {
        }
        #endregion Others
        #endregion Controls

        /// <summary>
        /// The side toolbar is shown in its own try block, so a failure there still lets the colour
        /// tab be selected.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            try
            {
                 
                try
                {
                    ShowSideToolBar();
                }
                catch
                {

                }
                SideTabControl.SelectTab("colorTab"); //Color tab is opened when Color button is clicked
            }
            catch
            {

            }

        }
        private void button2_Click(object sender, EventArgs e)
        {
           
        }

        /// <summary>
        /// Only switches the side tab. Unlike the other effect buttons, it neither shows the side
        /// toolbar nor pushes onto undoList.
        /// </summary>
        private void Brightness_Click(object sender, EventArgs e)
        {
            try
            {

                SideTabControl.SelectTab("brightnessTab"); 
            }
            catch
            {

            }
        }

        private void toolStrip6_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            try
            {
                // Any item click toggles the text box. When it is visible, drawText runs first and
                // then the box is hidden; showing it chooses the text tool.
                if (textBox1.Visible)
                {
                    drawText();
                    textBox1.Visible = false;
                }
                else
                {
                    textBox1.Visible = true;
                    currItem = Item.Text;
                }
            }
            catch
            {
            }

        }

        /// <summary>
        /// Turns the Home tab's text red while the mouse hovers. Nothing in this file sets it back.
        /// </summary>
        private void tabControl1_MouseHover(object sender, EventArgs e)
        {
            Home.ForeColor = Color.Red;
        }

        private void toolStripButton13_MouseDown(object sender, MouseEventArgs e)
        {

        }
        int tempWidth { get; set; }
        int tempHeight { get; set; }
        /// <summary>
        /// Both size boxes are filled from GAimg's current width and height. Unchecking the button
        /// does nothing.
        /// </summary>
        private void OrigImgRadioBtn_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (OrigImgRadioBtn.Checked)
                {
                    OrigImageSizeTxt.Text = GAimg.GAWidth + " x " + GAimg.GAHeight;
                    NewImageSizeTxt.Text = GAimg.GAWidth + " x " + GAimg.GAHeight;
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Unchecking clears and disables the preset combo.
        /// PredefinedSizeCombo_SelectedIndexChanged checks this radio button itself, which runs
        /// this handler again with Checked true.
        /// </summary>
        private void PreDefinedRadioBtn_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (PreDefinedRadioBtn.Checked == false)
                {
                    PredefinedSizeCombo.Text = string.Empty;
                    PredefinedSizeCombo.Enabled = false;
                }
                else
                {
                    PredefinedSizeCombo.Enabled = true;
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Unchecking clears the percentage box's text and disables it, and checking enables it
        /// again.
        /// </summary>
        private void PercentageRadioBtn_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (PercentageRadioBtn.Checked == false)
                {
                    PercentageNumUpDown.ResetText();
                    PercentageNumUpDown.Enabled = false;
                }
                else
                {
                    PercentageNumUpDown.Enabled = true;
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// When checked, the two boxes are seeded from GAimg. Setting Value raises their
        /// ValueChanged handlers, which write back into GAimg and refresh NewImageSizeTxt.
        /// </summary>
        private void CustomRadioBtn_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                if (CustomRadioBtn.Checked == false)
                {
                    customWidthNumUpDown.ResetText();
                    CustomHeightUpdown.ResetText();
                    customWidthNumUpDown.Enabled = false;
                    CustomHeightUpdown.Enabled = false;
                   

                }
                else
                {
                    customWidthNumUpDown.Enabled = true;
                    CustomHeightUpdown.Enabled = true;

                    // A value outside the control's Minimum and Maximum makes NumericUpDown throw
                    // ArgumentOutOfRangeException, which the catch swallows. The height is then
                    // not seeded.
                    customWidthNumUpDown.Value = GAimg.GAWidth;

                    CustomHeightUpdown.Value = GAimg.GAHeight ;
                       
                }
            }
            catch
            {
            }
        }

        private void PredefinedSizeCombo_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // Indexes 0 to 5 map to fixed sizes. For example, index 2 sets 640 x 480. Any
                // other index, such as -1 when nothing is selected, leaves GAimg as it was, but
                // the radio button is still checked and the text refreshed.
                switch (PredefinedSizeCombo.SelectedIndex)
                {
                    case 0:
                        GAimg.GAWidth = 1024;
                        GAimg.GAHeight = 768;
                        break;
                    case 1:
                        GAimg.GAWidth = 800;
                        GAimg.GAHeight = 600;
                        break;
                    case 2:
                        GAimg.GAWidth = 640;
                        GAimg.GAHeight =480;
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
                        break;
                }
                PreDefinedRadioBtn.Checked = true;
                NewImageSizeTxt.Text = GAimg.GAWidth + " x " + GAimg.GAHeight; 
            }
            catch
            {

            }
        }

        /// <summary>
        /// The control is resized to the target size, and newImage becomes a scaled copy of the
        /// displayed image. pictureBox1.Image is not replaced here, so the scaled copy shows only
        /// when a later step displays newImage.
        /// </summary>
        private void OKBtn_Click(object sender, EventArgs e)//ok button
        {
            try
            {
                pictureBox1.Width = GAimg.GAWidth;
                pictureBox1.Height = GAimg.GAHeight;
                newImage = new Bitmap(pictureBox1.Image, new Size(GAimg.GAWidth, GAimg.GAHeight));//set the size of the image
                ShowSideToolBar();

            }
            catch
            {

            }

        }
        /// <summary>
        /// The Bitmap(Image, Size) constructor draws the source scaled to the given size. This
        /// method uses no form state.
        /// </summary>
        public static System.Drawing.Image resizeImage(System.Drawing.Image imgToResize, Size size)
        { //function to resize the image
            return new Bitmap(imgToResize, size);
        }
        /// <summary>
        /// Writing 8000 back into Value raises this handler again with the capped value, so the
        /// rest of the body runs for 8000. Math.Ceiling rounds a fractional entry up, so 100.2
        /// becomes 101.
        /// </summary>
        private void customWidthNumUpDown_ValueChanged(object sender, EventArgs e)//change the value on the custom width
        {
            try
            {
                if (customWidthNumUpDown.Value > 8000)
                    customWidthNumUpDown.Value = 8000; //define a limit for the image to get resized
                GAimg.GAWidth = (int)Math.Ceiling(customWidthNumUpDown.Value);
                NewImageSizeTxt.Text = GAimg.GAWidth + " x " + GAimg.GAHeight;
            }
            catch
            {

            }
        }

        /// <summary>
        /// Same capping and rounding as the width handler. The text shows the current GAimg width
        /// together with the new height.
        /// </summary>
        private void CustomHeightUpdown_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (CustomHeightUpdown.Value > 8000)
                    CustomHeightUpdown.Value = 8000;
                GAimg.GAHeight = (int)Math.Ceiling(CustomHeightUpdown.Value);//set the size for the new image
                NewImageSizeTxt.Text = GAimg.GAWidth + " x " + GAimg.GAHeight;
            }
            catch
            {

            }
        }

        private void PercentageNumUpDown_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                // The division stays in decimal, so 150 gives 1.5 and enlarges the image, while 25
                // gives 0.25.
                decimal percent = PercentageNumUpDown.Value / 100;//modify the percentage value
                // The percentage applies to the picture's own size, so 1000 at 50 % gives 500, and
                // then 60 % gives 600. Math.Ceiling rounds up: 333 * 0.5 = 166.5 becomes 167.
                GAimg.GAWidth = (int)Math.Ceiling(OriginalImageSize.Width * percent);
                GAimg.GAHeight = (int)Math.Ceiling(OriginalImageSize.Height * percent);
                NewImageSizeTxt.Text = GAimg.GAWidth + " x " + GAimg.GAHeight;
            }
            catch
            {

            }
        }

        private void Facebook_Click(object sender, EventArgs e)
        {
           
        }

        /// <summary>
        /// Application.Exit ends the message loop for every open form, not just this one.
        /// </summary>
        private void Form1_FormClosed(object sender, FormClosedEventArgs e)
        {
            try
            {
                Application.Exit();


            }
            catch
            {

            }
        }

        /// <summary>
        /// Switches to the colour balance tab without showing the side toolbar or pushing onto
        /// undoList.
        /// </summary>
        private void button4_Click(object sender, EventArgs e)// value of colour modification through the toolbars
        {
        try
            {
                SideTabControl.SelectTab("colorBalance");
            }
            catch
            {

            }


        }


        
        /// <summary>
        /// With preview true, the balance is applied to previewBitmap and shown at once. With
        /// false, it is applied to originalBitmap and kept in resultBitmap without being displayed.
        /// Both do nothing while previewBitmap is null. Note the argument order: blue, green, red.
        /// </summary>
        private void ApplyColorBalance(bool preview)// (function) to apply the selected parameters of the color modified
        {
            try
            {
                if (previewBitmap == null) return;
                // The cast to byte keeps only the low 8 bits, so a track bar value of 256 would
                // arrive as 0.
                if (preview) pictureBox1.Image = ExtBitmap.ColorBalance(previewBitmap, (byte)trcBlue.Value, (byte)trcGreen.Value, (byte)trcRed.Value);//retreive the current value of the parameter red,green or blue
                else resultBitmap = ExtBitmap.ColorBalance(originalBitmap, (byte)trcBlue.Value, (byte)trcGreen.Value, (byte)trcRed.Value);//retreive the original color function

            }
            catch
            {

            }

        }

        /// <summary>
        /// All three labels are refreshed and a full preview is rendered whichever slider moved.
        /// </summary>
        private void ColourComponentValueChangedEventHandler(Object sender, EventArgs e)

        {
            try
            {
                lblBlueValue.Text = trcBlue.Value.ToString();
                lblGreenValue.Text = trcGreen.Value.ToString();
                lblRedValue.Text = trcRed.Value.ToString();
                ApplyColorBalance(true);
            }
            catch
            {

            }
        }

        private void ScreenSot_Click(object sender, EventArgs e)//screen shot button
        {
            try
            {
                CaptureMyScreen();
            }
            catch
            {

            }
        }
        /// <summary>
        /// Only the primary screen is captured, even on a multi-monitor setup. The bitmap has that
        /// screen's pixel size.
        /// </summary>
        private void CaptureMyScreen()//this is a function that takes a snapshot of the desktop
        {
            try
            {
                Rectangle bounds = Screen.PrimaryScreen.Bounds;//the size of the screen is retreived through the primaryscreen function
                int width = bounds.Width;
                int height = bounds.Height;

                //Creation of a new image
                Bitmap bmp = new Bitmap(width, height, PixelFormat.Format32bppArgb);

                //using a bitmap we store the screen that we captured
                Graphics g = Graphics.FromImage(bmp);


                // The copy is taken from the same primary screen the bitmap is sized from.
                // CopyFromScreen takes that screen's top-left corner and places it at 0, 0 in the
                // bitmap.
                g.CopyFromScreen(bounds.Left, bounds.Top, 0, 0, bounds.Size);
                // The Graphics is released before the bitmap is saved.
                g.Dispose();


                // The message comes before the save dialog. If the dialog is cancelled, the
                // capture is discarded when bmp is disposed.
                MessageBox.Show("Screen Captured");

                if (DialogResult.OK == sDlg.ShowDialog())
                {
                    bmp.Save(sDlg.FileName);
                }
                bmp.Dispose();
            }
            catch
            {

            }
        }
        private void autoCorrection_Click(object sender, EventArgs e)
        {
           
        }

        /// <summary>
        /// The undo push happens before the newImage check. The side panel then opens on the
        /// brightness tab, which holds the hue controls.
        /// </summary>
        private void hueButton_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("brightnessTab");
                }
            }
            catch
            {
            }
        }
            /// <summary>
            /// Draws one vertical line per pixel column. The hue passed to HSL equals the column
            /// index, so the strip covers hues 0 to Width-1, always at full saturation and
            /// lightness 0.5.
            /// </summary>
            void InitialiseHuePictureBox()
        {
            try
            {
                // creates a bitmap with the width of the slider on the picture box  
                Bitmap curHue = new Bitmap(huePictureBox.Width, huePictureBox.Height, PixelFormat.Format24bppRgb);
                // creates a graphics object for drawing on the bitmap 
                Graphics g = Graphics.FromImage(curHue);
                // loops through the whole width of the picture box 
                for (int i = 0; i < huePictureBox.Width; i++)
                {
                    // creates a new HSL for the current value of the loop 
                    HSL hueColour = new HSL(i, 1, 0.5f);
                    // and draws a line on the picture box with the colour of the HSL returned and incrementing to the right by 1 pixel 
                    using (Pen pen = new Pen(hueColour.RGB)) g.DrawLine(pen, i, 0, i, huePictureBox.Height);
                }
                g.Dispose();
                // sets the pictire box image to the newly created one 
                huePictureBox.Image = curHue;
            }
            catch
            {
            }
        }
        private void hueSlider_ValueChanged(object sender, EventArgs e)
        {
           
        }
       

        /// <summary>
        /// Apply step for a preview: the current newImage is pushed so the change can be undone,
        /// then the preview becomes the working image. If no preview exists, the push still happens
        /// and the image stays the same.
        /// </summary>
        private void applyHueBtn_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(newImage);
                if (modifiedImage != null)
                {
                    newImage = modifiedImage;
                    MessageBox.Show("Setting Applied.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Only prepares the temperature controls. The image is changed by
        /// TemperatureSlider_Scroll, and the change is committed by tempApplyButton_Click.
        /// </summary>
        private void TempButton_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("brightnessTab");
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Each scroll rebuilds the preview from newImage, so slider positions do not stack.
        /// modifiedImage holds the result until the Apply button commits it.
        /// </summary>
        private void TemperatureSlider_Scroll(object sender, EventArgs e)//set the temperature of the image(from cold to hot)
        {
            try
            {
                this.Cursor = Cursors.WaitCursor;
                modifiedImage = ColorSpace.ColorColdHotTemperature(newImage, TemperatureSlider.Value);
                pictureBox1.Image = modifiedImage;
                pictureBox1.Refresh();
                this.Cursor = Cursors.Default;

            }
            catch
            {

            }
        }

        /// <summary>
        /// Same commit pattern as the hue and tint Apply buttons.
        /// </summary>
        private void tempApplyButton_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(newImage);
                if (modifiedImage != null)
                {
                    newImage = modifiedImage;
                    MessageBox.Show("Setting Applied.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Only sets the isredEye flag. No pixels are changed here.
        /// </summary>
        private void redEyeCorrection_Click(object sender, EventArgs e)//remove redeye from a picture
        {
            isredEye = true;

        }

       

        /// <summary>
        /// Clears the red-eye mode flag set by the red-eye buttons.
        /// </summary>
        private void RedEye_Apply_Click(object sender, EventArgs e)
        {
            isredEye = false;
        }
        /// <summary>
        /// Each pixel in rect whose red is strictly higher than both green and blue becomes grey.
        /// For example, (200, 60, 70) averages to 330 / 3 = 110, giving (110, 110, 110). (100, 100,
        /// 50) is left alone because red does not exceed green. Integer division truncates, so 331
        /// / 3 is also 110.
        /// </summary>
        private void RemoveRedEye(Bitmap bm, Rectangle rect)//function to remove redeye from a picture
        {
            try
            {
                // rect must lie inside the bitmap. Otherwise GetPixel throws, and the catch keeps
                // the pixels already greyed.
                for (int y = rect.Top; y < rect.Bottom; y++)// down in y axis
                {
                    for (int x = rect.Left; x < rect.Right; x++)// right in x axis
                    {
                        Color pixel1 = bm.GetPixel(x, y);
                        if (pixel1.R > pixel1.G && pixel1.R > pixel1.B)
                        {
                            //Average of red, green and blue
                            byte gray = (byte)(((pixel1.R + pixel1.G + pixel1.B) / 3));
                            // The three-argument FromArgb sets alpha to 255, so greyed pixels
                            // become fully opaque.
                            bm.SetPixel(x, y, Color.FromArgb(gray, gray, gray));
                            // newImage is pointed at bm as soon as the first pixel changes.
                            newImage = bm;
                        }
                    }
                }
            }
            catch
            {

            }
        }

        private void BrightnessButton_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("brightnessTab");
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Opens the colour balance tab after pushing the displayed image onto undoList.
        /// </summary>
        private void toolStripButton16_Click_1(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("colorBalance");

                }
            }
            catch
            {

            }
        }



        /// <summary>
        /// Adds fixed offsets to the working image: red 0.1 (about 25), green 0.09 (about 23) and
        /// blue 0.01 (about 3) on the 0 to 255 scale. A grey pixel (100, 100, 100) comes out at
        /// about (125, 123, 103).
        /// </summary>
        private void autoCorrectionbutton_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    DomainUpDownBrightness.Text = TrackBarBrightness.Value.ToString();
                    float red_level = 0.1f;
                    float green_level = 0.09f;
                    float blue_level = 0.01f;
                    // The alpha offset of 10 in the last row pushes alpha far past 1, so every
                    // output pixel is fully opaque.
                    float[][] autoCorrectionMatrix = new float[][] {
        new float[] {1.0f  ,0.0f ,0.0f ,0.0f, 0.0f},
        new float[] {0.0f,1.0f ,0.0f ,0.0f ,0.0f},
        new float[] {0.0f ,0.0f ,1.0f ,0.0f ,0.0f},
        new float[] {0.0f ,0.0f ,0.0f ,1.0f ,0.0f},
        new float[] {red_level ,green_level ,blue_level ,10.0f ,1}// here the colors that are defined red green and blue are increase
        };
                    ColorMatrix autoCorrectionColorMatrix = new ColorMatrix(autoCorrectionMatrix);
                    ImageAttributes attributes = new ImageAttributes();
                    attributes.SetColorMatrix(autoCorrectionColorMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                    System.Drawing.Image pImg = newImage;
                    System.Drawing.Graphics graphics = null;
                    System.Drawing.Bitmap bmpDestination = new System.Drawing.Bitmap(pImg.Width, pImg.Height);
                    graphics = System.Drawing.Graphics.FromImage(bmpDestination);
                    graphics.DrawImage(pImg, new Rectangle(0, 0, bmpDestination.Width + 1, bmpDestination.Height + 1),
                                                0, 0, bmpDestination.Width + 1, bmpDestination.Height + 1, GraphicsUnit.Pixel, attributes);
                    // the image as it is performed in the function of the brighness color with a different level of R,G and B
                    pictureBox1.Image = bmpDestination;


                }
            }
            catch
            {

            }
        }
        /// <summary>
        /// Unlike the other effect buttons, this one pushes nothing onto undoList. It opens the
        /// crop tab and turns on red-eye mode.
        /// </summary>
        private void redEyeCorrectionbutton_Click(object sender, EventArgs e)
        {
            try
            {
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("cropTab");
                    isredEye = true;

                }
            }
            catch
            {

            }
        }

        private void RedEye_ApplyButoon_Click(object sender, EventArgs e)
        {
            isredEye = false;
        }

        /// <summary>
        /// The two steps sit in separate try blocks, so a failure in ShowSideToolBar still lets the
        /// colour tab open.
        /// </summary>
        private void toolStripButton5_Click(object sender, EventArgs e)// opening the color bar
        {
            try
            {
               

                ShowSideToolBar();
            }
            catch
            {

            }
            try
            {
                SideTabControl.SelectTab("colorTab");
            }
            catch
            {

            }
        }

        private void Fb_button_Click(object sender, EventArgs e)
        {
           
        }

       
        /// <summary>
        /// Opens the crop tab, which holds the tint sliders used by tintScrollChanged.
        /// </summary>
        private void tintButton_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("cropTab");
                }
            }
            catch
            {

            }
        }

        private void tintApplyBtn_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(newImage);
                if (modifiedImage != null)
                {
                    newImage = modifiedImage;
                    MessageBox.Show("Setting Applied.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Dividing by 255F maps each slider to 0 to 1, so 128 becomes about 0.502. The values are
        /// passed to ColorTint in blue, green, red order, and the result is kept in modifiedImage
        /// for tintApplyBtn_Click.
        /// </summary>
        private void tintScrollChanged(object sender, EventArgs e)//set the tintage of the color(within a range)
        {
            try
            {
                if (newImage != null)
                {
                    modifiedImage = ColorSpace.ColorTint(newImage, blueTintScroll.Value / 255F, GreenTintScroll.Value / 255F, RedTintScroll.Value / 255F);
                    pictureBox1.Image = modifiedImage;
                    pictureBox1.Refresh();
                }
            }
            catch
            {

            }
        }

        private void saturationBtn_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push(pictureBox1.Image);
                if (newImage != null)
                {
                    ShowSideToolBar();
                    SideTabControl.SelectTab("brightnessTab");//open the saturation menu
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// The slider value is negated before SetSaturation, so a higher slider position gives more
        /// saturation.
        /// </summary>
        private void SaturationSlider_Scroll(object sender, EventArgs e)//saturation button function(changing the saturation level)
        {
            try
            {
                if (newImage != null)
                {
                    SetSaturation(SaturationSlider.Value * (-1.0f));
                }
            }
            catch
            {

            }
        }
        private void SetSaturation(float saturationValue)
        {
            try
            {
                // saturation = 1 - v / 10. Slider 5 gives v = -5, so saturation is 1.5 and the
                // weighted share below is -0.5. Slider 0 gives 1 and 0, which is the identity. A
                // slider at -10 would give saturation 0, where every channel becomes the weighted
                // sum rwgt*R + gwgt*G + bwgt*B, a grey image.
                saturation = 1f - saturationValue / 10f;
                Console.WriteLine(saturation);
                // This is the share of the weighted grey mixed into each output. It goes negative
                // once saturation is above 1, which pushes colours away from grey.
                float staurationLevel = 1f - saturation;
                ImageAttributes imageAttr = new ImageAttributes();

                //Calculating the saturation and diabling all the other colors
                redToRed = staurationLevel * rwgt + saturation;
                // Each row is one input channel and each column one output channel. The weighted
                // share goes to all three outputs, and saturation is added only on the diagonal
                // (redToRed, greenToGreen, blueToBlue).
                redToGreen = staurationLevel * rwgt;
                redToBlue = staurationLevel * rwgt;
                greenToRed = staurationLevel * gwgt;
                greenToGreen = staurationLevel * gwgt + saturation;
                greenToBlue = staurationLevel * gwgt;
                blueToRed = staurationLevel * bwgt;
                blueToGreen = staurationLevel * bwgt;
                blueToBlue = staurationLevel * bwgt + saturation;

                //Creating the saturation matrix
                float[][] saturationMatrix = {
                                             new float[] {redToRed,redToGreen,redToBlue,0,0},
                                             new float[] {greenToRed,greenToGreen,greenToBlue,0,0},
                                             new float[] {blueToRed,blueToGreen,blueToBlue,0,0},
                                             new float[] {0,0,0,1,0},
                                             new float[] {0.01f,0.01f,0.01f,0,1} };

                //Creating a color matrix out of the matrix
                ColorMatrix clrMatrix = new ColorMatrix(saturationMatrix);

                //Setting the color matrix to the image attributes
                imageAttr.SetColorMatrix(clrMatrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);

                // Always starts from newImage, so slider moves never compound. The last row of the
                // matrix adds 0.01, about 2.5, to every channel.
                System.Drawing.Image pImg = newImage;
                System.Drawing.Graphics graphics = null;
                System.Drawing.Bitmap bmpDestination = new System.Drawing.Bitmap(pImg.Width, pImg.Height);
                graphics = System.Drawing.Graphics.FromImage(bmpDestination);
                graphics.DrawImage(pImg, new Rectangle(0, 0, bmpDestination.Width, bmpDestination.Height),
                                            0, 0, bmpDestination.Width, bmpDestination.Height, GraphicsUnit.Pixel, imageAttr);
                // Kept in modifiedImage so SaturationApplyBtn_Click can make it the working image.
                modifiedImage = bmpDestination;
                pictureBox1.Image = bmpDestination;

            }
            catch
            {

            }
        }

        private void SaturationApplyBtn_Click(object sender, EventArgs e)//saturation apply button
        {
            try
            {
                undoList.Push(newImage);
                if (modifiedImage != null)
                {
                    newImage = modifiedImage;
                    MessageBox.Show("Setting Applied.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Every channel is replaced by 255 minus itself, so (10, 200, 255) becomes (245, 55, 0).
        /// The three-argument FromArgb sets alpha to 255, so transparent pixels come out opaque.
        /// </summary>
        public void setinvert()//function to fill the image with inverted colors (conversion of colors to negative)
        {
            try
            {
                // bitmapO is the same object as newImage. The pixels of newImage itself are
                // rewritten, and no copy is made.
                Bitmap bitmapO = newImage;
                Color p;

                // GetPixel and SetPixel are called once per pixel, so time grows with width ×
                // height. The caller shows a wait cursor for this.
                for (int x = 0; x < bitmapO.Width; x++)
                {
                    for (int y = 0; y < bitmapO.Height; y++)
                    {
                        p = bitmapO.GetPixel(x, y);
                        bitmapO.SetPixel(x, y, Color.FromArgb(255 - p.R, 255 - p.G, 255 - p.B));// Assign the value of the max 255 to the new value to get invert colors 

                    }
                }

                this.Cursor = Cursors.Default;
                pictureBox1.Image = bitmapO;

            }
            catch
            {

            }
        }
        /// <summary>
        /// A clone is pushed because setinvert rewrites newImage in place. The flag alternates: the
        /// first click inverts, the second only clears the flag and leaves the pixels inverted, and
        /// the third inverts again, which restores the original colours.
        /// </summary>
        private void Invert_Click(object sender, EventArgs e)//invert button function
        {
            try
            {
                undoList.Push((Image)pictureBox1.Image?.Clone());
                if (newImage != null)
                {
                    if (!isInverted)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        setinvert();
                        this.Cursor = Cursors.Default;
                        isInverted = true;
                    }
                    else
                        isInverted = false;


                }
            }
            catch
            {

            }
        }
        
        /// <summary>
        /// Builds a 256-entry lookup table. The exponent 1.0/1/color works out to 1/color. With
        /// color 2, input 64 gives 255 × (64/255)^0.5 ≈ 127.7, and adding 0.5 before truncating
        /// gives 128. With color 1, the table is the identity. Inputs 0 and 255 map to themselves
        /// for any positive color.
        /// </summary>
        private byte[] CreateGammaArray(double color)//function to set the gamma of the color
        {
            byte[] gammaArray = new byte[256];
            for (int i = 0; i < 256; i++)
            {
                gammaArray[i] = (byte)Math.Min(255, (int)((255.0 * Math.Pow(i / 255.0, 1.0 / 1 / color)) + 0.5));
            }
            return gammaArray;
        }
        public void SetGamma(double red, double green, double blue)//function to set the gamma of the red green and blue colors
        {
            try
            {
                Bitmap bitmapO = newImage;
                Color p;

                for (int x = 0; x < bitmapO.Width; x++)
                {
                    for (int y = 0; y < bitmapO.Height; y++)
                    {
                        p = bitmapO.GetPixel(x, y);
                        bitmapO.SetPixel(x, y, Color.FromArgb(255 - p.R, 255 - p.G, 255 - p.B));
                    }
                }
                // One table per channel, so each channel can take its own exponent.
                byte[] redGamma = CreateGammaArray(red);
                byte[] greenGamma = CreateGammaArray(green);
                byte[] blueGamma = CreateGammaArray(blue);

                for (int x = 0; x < bitmapO.Width; x++)
                {
                    for (int y = 0; y < bitmapO.Height; y++)
                    {

                        p = bitmapO.GetPixel(x, y);
                        // Each channel value is used as an index into its table, which is why the
                        // tables need exactly 256 entries.
                        bitmapO.SetPixel(x, y, Color.FromArgb(redGamma[p.R], greenGamma[p.G], blueGamma[p.B]));// Assign value of max 255 to correct the colors by a 
                                                                                                                // logaritmic function of cubic root and exponential 
                    }
                }
                this.Cursor = Cursors.Default;
                pictureBox1.Image = bitmapO;
            }
            catch
            {

            }
        }
               private void Gamma_Click(object sender, EventArgs e)//set gamma button (changing the color to become invert in a point of the image)
        {
            try
            {
                undoList.Push((Image)pictureBox1.Image?.Clone());
                if (newImage != null)
                {
                    if (!isGammaSet)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        // Red and green get gamma 1, the identity table. Blue gets 2, which raises
                        // mid-range blue, for example 64 to 128.
                        SetGamma(1, 1, 2);
                        this.Cursor = Cursors.Default;
                        isGammaSet = true;
                    }
                    else
                        isGammaSet = false;
                }
            }
            catch
            {

            }
        }


        /// <summary>
        /// Like setinvert, this rewrites newImage in place with 255 minus each channel and displays
        /// the result.
        /// </summary>
        public void vintages()//function to fill the image with inverted colors 
        {
            try
            {
                Bitmap bitmapO = newImage;
                Color p;

                for (int x = 0; x < bitmapO.Width; x++)
                {
                    for (int y = 0; y < bitmapO.Height; y++)
                    {
                        p = bitmapO.GetPixel(x, y);
                        bitmapO.SetPixel(x, y, Color.FromArgb(255 - p.R, 255 - p.G, 255 - p.B));

                    }
                }

                this.Cursor = Cursors.Default;
                pictureBox1.Image = bitmapO;

            }
            catch
            {

            }
        }
        /// <summary>
        /// Same toggle pattern as Invert_Click, tracked by isVintage: effects run only on the
        /// clicks that find the flag false.
        /// </summary>
        private void Vintage_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push((Image)pictureBox1.Image?.Clone());
                if (newImage != null)
                {
                    if (!isVintage)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        vintages();
                        this.Cursor = Cursors.Default;
                        isVintage = true;
                    }
                    else
                        isVintage = false;
                }
            }
            catch
            {

            }
        }
        /// <summary>
        /// Works on newImage in place. The values that reach the clamp are R - 255, G - 255 and B.
        /// R - 255 is never positive, so red and green end at 0, and blue keeps its value: (120,
        /// 80, 200) becomes (0, 0, 200).
        /// </summary>
        public void SetColorBlueifyFilter()
        {
           try
            {
                Bitmap bitmapO = newImage;
                Color p;

                for (int x = 0; x < bitmapO.Width; x++)
                {
                    for (int y = 0; y < bitmapO.Height; y++)
                    {
                        p = bitmapO.GetPixel(x, y);
                        int r, g, b;
                        r = 0;
                        g = 0;
                        b = 0;

                        r = p.R;
                        g = p.G - 255;
                        b = p.B - 255;

                        r = p.R - 255;
                        g = p.G;
                        b = p.B - 255;

                        r = p.R - 255;
                        g = p.G - 255;
                        b = p.B;


                        // Each channel is clamped to 0 to 255 before the byte cast, so negative
                        // differences become 0 and do not wrap around.
                        r = Math.Max(r, 0);
                        r = Math.Min(255, r);
                        g = Math.Max(g, 0);
                        g = Math.Min(255, g);
                        b = Math.Max(b, 0);
                        b = Math.Min(255, b);
                        bitmapO.SetPixel(x, y, Color.FromArgb((byte)r, (byte)g, (byte)b));

                    }
                }

                this.Cursor = Cursors.Default;
                pictureBox1.Image = bitmapO;
           }
            catch
            {
            }
        }
        /// <summary>
        /// Same toggle as Invert_Click, tracked by isBlueified. A clone of the displayed image is
        /// pushed first because SetColorBlueifyFilter overwrites newImage's pixels.
        /// </summary>
        private void Blueifly_Click(object sender, EventArgs e)
        {
            try
            {
                undoList.Push((Image)pictureBox1.Image?.Clone());
                if (newImage != null)
                {
                    if (!isBlueified)
                    {
                        this.Cursor = Cursors.WaitCursor;
                        SetColorBlueifyFilter();
                        this.Cursor = Cursors.Default;
                        isBlueified = true;
                    }
                    else
                        isBlueified = false;
                }


            }
            catch
            {

            }
        }

    
    }
}

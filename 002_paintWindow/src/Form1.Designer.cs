using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using paintWindow.Antivirus;
using paintWindow.ApplicationRequirement;

namespace paintWindow
{
    partial class Form1
    {
        [DllImport("user32.dll")]
        public static extern int SendMessage(IntPtr hWnd, int Msg, int wParam, int lParam);
        [DllImport("user32.dll")]
        public static extern bool ReleaseCapture();

        private IContainer components = null;
        private Bitmap newImage, originalBitmap, previewBitmap, resultBitmap, modifiedImage, updateImage;
        private Stack<Image> undoList = new Stack<Image>();
        private Stack<string> textUndoList = new Stack<string>();
        private GAImage GAimg;
        private ImageHelper imgHelper;
        private Size OriginalImageSize;
        // zoomFactor: the pixels one zoom step adds to or takes from the picture box's sides.
        private int zoomFactor = 50, secondsCounter, x, y;
        private Item currItem;
        // The rectangle dragged on the picture: dragStart and dragBox in pictureBox1's points, selection in the bitmap's pixels.
        private Point dragStart;
        private Rectangle dragBox, selection;
        // The colour fields start at 0, 0, 0, 255: opaque black.
        private Color paintColor = Color.Black;
        private string textToDraw, _bitmapPath;
        private double installedVersion;
        private bool update, isGray, isCropButton, draw, Makeselection, IsCrop, isredEye, isInverted, isGammaSet, isVintage, isBlueified, isAqua, isSunGlow;
        private float saturation, redToRed, redToGreen, redToBlue, greenToRed, greenToGreen, greenToBlue, blueToRed, blueToGreen, blueToBlue;
        // Luminance weights of red, green and blue for the saturation matrix.
        private float rwgt = 0.3086f, gwgt = 0.6094f, bwgt = 0.0820f;
        private System.Windows.Forms.Timer MainFormTimerHandling;
        private OpenFileDialog openDialog;
        private SaveFileDialog sDlg;
        private InternetConnectionAndWebRequest Internet_WebRequest = new InternetConnectionAndWebRequest();
        private ApplicationActivation Application_Activation = new ApplicationActivation();
        private SQLiteProcess _SQLiteProcess = new SQLiteProcess();

        private Panel panelpicturebox, cropPanel;
        private PictureBox pictureBox1, pictureBox2, pictureBox3, huePictureBox;
        private SplitContainer splitContainer1;
        private TabControl SideTabControl;
        private ToolStrip toolStrip1, toolStrip6, toolStrip7, toolStrip8, toolStrip9, sideStrip;
        private ToolStripButton toolStripButton1, toolStripButton2, toolStripButton3, toolStripButton4, toolStripButton5, toolStripButton6,
            toolStripButton7, toolStripButton16, toolStripButton20, toolStripButton21, toolStripButton22, toolStripButton25,
            toolStripButton26, toolStripButton27, toolStripButton28, toolStripButton29, toolStripButton30, toolStripButton32,
            toolStripButton33, toolStripButton34, toolStripButton38, toolStripButton39, toolStripButton40, toolStripButton41,
            grayScale, ScreenSot, Invert, Gamma, Vintage, Blueifly, Aqua, SunGlow, autoCorrectionbutton, GaussiaonBar,
            redEyeCorrectionbutton, BrightnessButton, Brightness, hueButton, TempButton, tintButton, saturationBtn,
            colorButton, colorBalanceButton;
        private ToolStripMenuItem rotation90ToolStripMenuItem, rotation180ToolStripMenuItem, flipHorizantalToolStripMenuItem,
            flipVerticalToolStripMenuItem, zoom50ToolStripMenuItem, toolStripMenuItem2, normalToolStripMenuItem,
            stretchToolStripMenuItem, zoomToolStripMenuItem;
        private ToolStripComboBox toolStripComboBox1, toolStripComboBox2, toolStripComboBox3, toolStripComboBox4;
        private ToolStripTextBox toolStripTextBox2;
        private TextBox textBox1, textBoxred, textBoxgreen, textBoxblue, textBoxalfa, hueTextBox;
        private TrackBar red, green, blue, alpha, trcRed, trcGreen, trcBlue, hueSlider, TemperatureSlider, RedTintScroll,
            GreenTintScroll, blueTintScroll, SaturationSlider, TrackBarBrightness;
        private Label redval, greenval, blueval, alphaval, lblRedValue, lblGreenValue, lblBlueValue, OrigImageSizeTxt,
            NewImageSizeTxt, Home, lblHomeMessageDescription1, lblHomeMessageDescription2, lblLicenseExpireText2, label26,
            labelcheckupdate;
        private DomainUpDown DomainUpDownBrightness;
        private ComboBox cmbgEdgeDetection, PredefinedSizeCombo;
        private RadioButton OrigImgRadioBtn, PreDefinedRadioBtn, PercentageRadioBtn, CustomRadioBtn;
        private NumericUpDown customWidthNumUpDown, CustomHeightUpdown, PercentageNumUpDown;
        private Button Crop, buttonColorApply, redEyeCorrection, RedEye_Apply, RedEye_ApplyButoon, RedEyeRemove, tintApplyBtn,
            OKBtn, applyHueBtn, tempApplyButton, SaturationApplyBtn, ColorBalApply, activateBtn, buttonUpdate, buttonAbout,
            button1, chatNow, button4, button5;

        public Form1()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            components = new Container();
            openDialog = new OpenFileDialog();
            sDlg = new SaveFileDialog();
            SuspendLayout();

            // Mono paints no item given to the ToolStrip constructor, so the items are added after it.
            ToolStrip Strip(params ToolStripItem[] items)
            {
                var strip = new ToolStrip { LayoutStyle = ToolStripLayoutStyle.Flow };
                strip.Items.AddRange(items);
                return strip;
            }

            // Licence line, update, help and window buttons.
            var header = new FlowLayoutPanel { Dock = DockStyle.Top, AutoSize = true };
            header.Controls.AddRange(new Control[] {
                Home = new Label { Text = "Home" },
                label26 = new Label { Text = "TRIAL", ForeColor = Color.Red },
                lblHomeMessageDescription1 = new Label { Tag = "You are using the {0}." },
                lblHomeMessageDescription2 = new Label { Tag = "Days remaining: {0}" },
                lblLicenseExpireText2 = new Label { Tag = "Your {0} has expired." },
                activateBtn = new Button { Text = "Activate" },
                buttonUpdate = new Button { Text = "Check for update" },
                labelcheckupdate = new Label { Text = "Checking for update...", Visible = false },
                buttonAbout = new Button { Text = "About" },
                button1 = new Button { Text = "Support" },
                chatNow = new Button { Text = "Chat" },
                button4 = new Button { Text = "_" },
                button5 = new Button { Text = "X" } });
            foreach (Control ctl in header.Controls)
            {
                ctl.AutoSize = true;
                if (ctl is Button) ((Button)ctl).AutoSizeMode = AutoSizeMode.GrowAndShrink;
                if (ctl is Label) ctl.Margin = new Padding(3, 9, 3, 0);
            }

            toolStrip1 = Strip(
                toolStripButton3 = new ToolStripButton("Open", null, toolStripButton3_Click),
                toolStripButton2 = new ToolStripButton("Save", null, toolStripButton2_Click),
                toolStripButton1 = new ToolStripButton("New", null, toolStripButton1_Click),
                toolStripButton22 = new ToolStripButton("Print", null, toolStripButton22_Click),
                ScreenSot = new ToolStripButton("Screenshot", null, ScreenSot_Click));
            toolStrip7 = Strip(
                toolStripButton27 = new ToolStripButton("Rotate left", null, toolStripButton27_Click),
                toolStripButton28 = new ToolStripButton("Rotate right", null, toolStripButton28_Click),
                toolStripButton33 = new ToolStripButton("Flip horizontal", null, toolStripButton33_Click),
                toolStripButton34 = new ToolStripButton("Flip vertical", null, toolStripButton34_Click),
                toolStripButton29 = new ToolStripButton("Zoom in", null, toolStripButton29_Click),
                toolStripButton30 = new ToolStripButton("Zoom out", null, toolStripButton30_Click),
                toolStripButton20 = new ToolStripButton("Grow", null, toolStripButton20_Click),
                toolStripButton21 = new ToolStripButton("Enlarge", null, toolStripButton21_Click_1),
                new ToolStripDropDownButton("Turn", null,
                    rotation90ToolStripMenuItem = new ToolStripMenuItem("Rotate right", null, rotation90ToolStripMenuItem_Click),
                    rotation180ToolStripMenuItem = new ToolStripMenuItem("Rotate left", null, rotation180ToolStripMenuItem_Click),
                    flipHorizantalToolStripMenuItem = new ToolStripMenuItem("Flip horizontal", null, flipHorizantalToolStripMenuItem_Click),
                    flipVerticalToolStripMenuItem = new ToolStripMenuItem("Flip vertical", null, flipVerticalToolStripMenuItem_Click)),
                new ToolStripDropDownButton("Size", null,
                    zoom50ToolStripMenuItem = new ToolStripMenuItem("Smaller", null, zoom50ToolStripMenuItem_Click),
                    toolStripMenuItem2 = new ToolStripMenuItem("Larger", null, toolStripMenuItem2_Click)),
                new ToolStripDropDownButton("View", null,
                    normalToolStripMenuItem = new ToolStripMenuItem("Normal", null, normalToolStripMenuItem_Click),
                    stretchToolStripMenuItem = new ToolStripMenuItem("Stretch", null, stretchToolStripMenuItem_Click),
                    zoomToolStripMenuItem = new ToolStripMenuItem("Zoom", null, zoomToolStripMenuItem_Click)),
                toolStripButton25 = new ToolStripButton("Crop", null, toolStripButton25_Click),
                toolStripButton26 = new ToolStripButton("Resize", null, toolStripButton26_Click),
                toolStripButton7 = new ToolStripButton("Draw text", null, toolStripButton7_Click));
            toolStrip8 = Strip(
                grayScale = new ToolStripButton("Grayscale", null, grayScale_Click),
                Invert = new ToolStripButton("Invert", null, Invert_Click),
                Gamma = new ToolStripButton("Gamma", null, Gamma_Click),
                Vintage = new ToolStripButton("Vintage", null, Vintage_Click),
                Blueifly = new ToolStripButton("Blueify", null, Blueifly_Click),
                Aqua = new ToolStripButton("Aqua", null, Aqua_Click),
                SunGlow = new ToolStripButton("Sun glow", null, SunGlow_Click),
                autoCorrectionbutton = new ToolStripButton("Auto correct", null, autoCorrectionbutton_Click),
                toolStripButton32 = new ToolStripButton("Border", null, toolStripButton32_Click),
                GaussiaonBar = new ToolStripButton("Edges", null, GaussiaonBar_Click),
                redEyeCorrectionbutton = new ToolStripButton("Red eye", null, redEyeCorrectionbutton_Click));
            toolStrip9 = Strip(
                toolStripButton5 = new ToolStripButton("Colour", null, toolStripButton5_Click),
                BrightnessButton = new ToolStripButton("Brightness", null, BrightnessButton_Click),
                hueButton = new ToolStripButton("Hue", null, hueButton_Click),
                TempButton = new ToolStripButton("Temperature", null, TempButton_Click),
                tintButton = new ToolStripButton("Tint", null, tintButton_Click),
                saturationBtn = new ToolStripButton("Saturation", null, saturationBtn_Click),
                toolStripButton16 = new ToolStripButton("Colour balance", null, toolStripButton16_Click_1));
            // Any click on this strip shows the movable text box, or draws its text and hides it.
            toolStrip6 = Strip(
                toolStripButton6 = new ToolStripButton("Text"),
                toolStripTextBox2 = new ToolStripTextBox { AutoSize = false, Width = 150 },
                toolStripComboBox2 = new ToolStripComboBox { Text = FontFamily.GenericSansSerif.Name },
                toolStripComboBox3 = new ToolStripComboBox { Text = "12" },
                toolStripComboBox4 = new ToolStripComboBox { Text = "Regular" },
                toolStripComboBox1 = new ToolStripComboBox());
            toolStripComboBox3.Items.AddRange(new object[] { "8", "10", "12", "14", "16", "20", "24", "32", "48", "72" });
            toolStripComboBox4.Items.AddRange(new object[] { "Regular", "Bold", "Italic", "Underline", "Strikeout" });
            toolStripComboBox1.Items.AddRange(new object[] { "N", "S", "E", "W", "NE", "NW", "SE", "SW" });
            toolStrip6.ItemClicked += toolStrip6_ItemClicked;
            toolStripTextBox2.TextChanged += toolStripTextBox2_TextChanged;
            toolStripTextBox2.KeyDown += toolStripTextBox2_KeyDown;
            // Opening a picture enables these.
            foreach (ToolStripItem item in new ToolStripItem[] { toolStripButton1, toolStripButton2, toolStripButton22, toolStripButton25,
                toolStripButton26, toolStripButton27, toolStripButton28, toolStripButton29, toolStripButton30, toolStripButton32, grayScale, ScreenSot })
                item.Enabled = false;
            toolStrip7.Enabled = toolStrip8.Enabled = toolStrip9.Enabled = false;

            // The picture, with the text box that the text tool moves over it.
            pictureBox1 = new PictureBox { Location = new Point(1, 1), Size = new Size(618, 388), SizeMode = PictureBoxSizeMode.Zoom };
            pictureBox1.MouseDown += pictureBox1_MouseDown;
            pictureBox1.MouseMove += pictureBox1_MouseMove;
            pictureBox1.MouseUp += pictureBox1_MouseUp;
            pictureBox1.Paint += pictureBox1_Paint;
            textBox1 = new TextBox { Multiline = true, Visible = false, Location = new Point(20, 20), Size = new Size(200, 60) };
            textBox1.TextChanged += textBox1_TextChanged;
            panelpicturebox = new Panel { Dock = DockStyle.Fill, AutoScroll = true, BackColor = SystemColors.ControlDark };
            panelpicturebox.Controls.AddRange(new Control[] { textBox1, pictureBox1 });

            // The side panel's sliders and buttons.
            red = new TrackBar(); green = new TrackBar(); blue = new TrackBar(); alpha = new TrackBar();
            trcRed = new TrackBar(); trcGreen = new TrackBar(); trcBlue = new TrackBar();
            RedTintScroll = new TrackBar(); GreenTintScroll = new TrackBar(); blueTintScroll = new TrackBar();
            hueSlider = new TrackBar { Maximum = 360 };
            TemperatureSlider = new TrackBar { Minimum = -100, Maximum = 100 };
            SaturationSlider = new TrackBar { Minimum = -10, Maximum = 10 };
            TrackBarBrightness = new TrackBar { Minimum = -100, Maximum = 100 };
            foreach (TrackBar t in new[] { red, green, blue, alpha, trcRed, trcGreen, trcBlue, RedTintScroll, GreenTintScroll, blueTintScroll })
                t.Maximum = 255;
            trcRed.Value = trcGreen.Value = trcBlue.Value = 255;
            foreach (TrackBar t in new[] { red, green, blue, alpha, trcRed, trcGreen, trcBlue, RedTintScroll, GreenTintScroll, blueTintScroll,
                hueSlider, TemperatureSlider, SaturationSlider, TrackBarBrightness })
            {
                t.Width = 250;
                t.TickStyle = TickStyle.None;
            }
            red.ValueChanged += red_Scroll;
            green.ValueChanged += green_Scroll;
            blue.ValueChanged += blue_Scroll;
            alpha.ValueChanged += alpha_Scroll;
            trcRed.ValueChanged += ColourComponentValueChangedEventHandler;
            trcGreen.ValueChanged += ColourComponentValueChangedEventHandler;
            trcBlue.ValueChanged += ColourComponentValueChangedEventHandler;
            RedTintScroll.ValueChanged += tintScrollChanged;
            GreenTintScroll.ValueChanged += tintScrollChanged;
            blueTintScroll.ValueChanged += tintScrollChanged;
            hueSlider.ValueChanged += hueSlider_Scroll;
            TemperatureSlider.ValueChanged += TemperatureSlider_Scroll;
            SaturationSlider.ValueChanged += SaturationSlider_Scroll;
            TrackBarBrightness.ValueChanged += trackBar1_Scroll_1;

            cmbgEdgeDetection = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 200 };
            cmbgEdgeDetection.Items.AddRange(new object[] { "None", "DoG Type 1", "DoG Type 2", "DoG Type 1 - Invert",
                "DoG Type 2 - Invert", "DoG Type 1 - 128 Bias", "DoG Type 2 - 96 Bias" });
            cmbgEdgeDetection.SelectedIndexChanged += cmbgEdgeDetection_SelectedIndexChanged;
            PredefinedSizeCombo = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 200, Enabled = false };
            PredefinedSizeCombo.Items.AddRange(new object[] { "1024 x 768", "800 x 600", "640 x 480", "448 x 336", "314 x 235", "160 x 160" });
            PredefinedSizeCombo.SelectedIndexChanged += PredefinedSizeCombo_SelectedIndexChanged;
            customWidthNumUpDown = new NumericUpDown { Minimum = 1, Maximum = 10000, Enabled = false };
            CustomHeightUpdown = new NumericUpDown { Minimum = 1, Maximum = 10000, Enabled = false };
            PercentageNumUpDown = new NumericUpDown { Minimum = 1, Maximum = 1000, Value = 100, Enabled = false };
            customWidthNumUpDown.ValueChanged += customWidthNumUpDown_ValueChanged;
            CustomHeightUpdown.ValueChanged += CustomHeightUpdown_ValueChanged;
            PercentageNumUpDown.ValueChanged += PercentageNumUpDown_ValueChanged;
            OrigImgRadioBtn = new RadioButton { Text = "Original size" };
            PreDefinedRadioBtn = new RadioButton { Text = "Predefined size" };
            PercentageRadioBtn = new RadioButton { Text = "Percentage" };
            CustomRadioBtn = new RadioButton { Text = "Custom size" };
            OrigImgRadioBtn.CheckedChanged += OrigImgRadioBtn_CheckedChanged;
            PreDefinedRadioBtn.CheckedChanged += PreDefinedRadioBtn_CheckedChanged;
            PercentageRadioBtn.CheckedChanged += PercentageRadioBtn_CheckedChanged;
            CustomRadioBtn.CheckedChanged += CustomRadioBtn_CheckedChanged;

            buttonColorApply = new Button { Text = "Apply colour" };
            redEyeCorrection = new Button { Text = "Red eye" };
            RedEye_Apply = new Button { Text = "Apply" };
            RedEye_ApplyButoon = new Button { Text = "Done" };
            RedEyeRemove = new Button { Text = "Remove" };
            tintApplyBtn = new Button { Text = "Apply tint" };
            OKBtn = new Button { Text = "OK" };
            applyHueBtn = new Button { Text = "Apply hue" };
            tempApplyButton = new Button { Text = "Apply temperature" };
            SaturationApplyBtn = new Button { Text = "Apply saturation" };
            ColorBalApply = new Button { Text = "Apply" };
            buttonColorApply.Click += buttonColorApply_Click;
            redEyeCorrection.Click += redEyeCorrection_Click;
            RedEye_Apply.Click += RedEye_Apply_Click;
            RedEye_ApplyButoon.Click += RedEye_ApplyButoon_Click;
            RedEyeRemove.Click += RedEyeRemove_Click;
            tintApplyBtn.Click += tintApplyBtn_Click;
            OKBtn.Click += OKBtn_Click;
            applyHueBtn.Click += applyHueBtn_Click;
            tempApplyButton.Click += tempApplyButton_Click;
            SaturationApplyBtn.Click += SaturationApplyBtn_Click;
            ColorBalApply.Click += ColorBalApply_Click;
            cropPanel = new Panel { Visible = false, AutoSize = true };
            cropPanel.Controls.Add(Crop = new Button { Text = "Crop", Enabled = false });
            Crop.Click += Crop_Click;

            Label L(string text) => new Label { Text = text, AutoSize = true };
            FlowLayoutPanel Row(params Control[] cs)
            {
                var row = new FlowLayoutPanel { AutoSize = true };
                row.Controls.AddRange(cs);
                return row;
            }
            TabPage Tab(string name, string text, params Control[] cs)
            {
                var flow = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, WrapContents = false, AutoScroll = true };
                flow.Controls.AddRange(cs);
                foreach (Control ctl in cs) if (ctl is Button || ctl is RadioButton) ctl.AutoSize = true;
                var page = new TabPage(text) { Name = name };
                page.Controls.Add(flow);
                return page;
            }
            SideTabControl = new TabControl { Dock = DockStyle.Fill };
            SideTabControl.MouseHover += tabControl1_MouseHover;
            SideTabControl.TabPages.AddRange(new[] {
                Tab("colorTab", "Colour",
                    redval = L("R: 0"), red, greenval = L("G: 0"), green, blueval = L("B: 0"), blue, alphaval = L("A: 0"), alpha,
                    Row(textBoxred = new TextBox { Text = "0", Width = 40 }, textBoxgreen = new TextBox { Text = "0", Width = 40 },
                        textBoxblue = new TextBox { Text = "0", Width = 40 }, textBoxalfa = new TextBox { Text = "255", Width = 40 }),
                    buttonColorApply, pictureBox3 = new PictureBox { Size = new Size(40, 40), BorderStyle = BorderStyle.FixedSingle },
                    L("Edge detection"), cmbgEdgeDetection),
                Tab("cropTab", "Crop / tint",
                    cropPanel, redEyeCorrection, RedEye_Apply, RedEye_ApplyButoon, RedEyeRemove,
                    L("Red tint"), RedTintScroll, L("Green tint"), GreenTintScroll, L("Blue tint"), blueTintScroll, tintApplyBtn),
                Tab("resizeTab", "Resize",
                    OrigImageSizeTxt = L(""), OrigImgRadioBtn, PreDefinedRadioBtn, PredefinedSizeCombo, PercentageRadioBtn, PercentageNumUpDown,
                    CustomRadioBtn, Row(customWidthNumUpDown, CustomHeightUpdown), NewImageSizeTxt = L(""), OKBtn),
                Tab("brightnessTab", "Light",
                    L("Brightness"), TrackBarBrightness, DomainUpDownBrightness = new DomainUpDown { Text = "0" },
                    L("Hue"), huePictureBox = new PictureBox { Size = new Size(250, 12) }, hueSlider, hueTextBox = new TextBox { Text = "0" }, applyHueBtn,
                    L("Temperature"), TemperatureSlider, tempApplyButton, L("Saturation"), SaturationSlider, SaturationApplyBtn),
                Tab("colorBalance", "Balance",
                    lblRedValue = L("255"), trcRed, lblGreenValue = L("255"), trcGreen, lblBlueValue = L("255"), trcBlue, ColorBalApply,
                    pictureBox2 = new PictureBox { Image = new Bitmap(1, 1), Visible = false }) });

            sideStrip = Strip(
                toolStripButton38 = new ToolStripButton("Rotate right", null, toolStripButton38_Click),
                toolStripButton39 = new ToolStripButton("Rotate left", null, toolStripButton39_Click),
                toolStripButton40 = new ToolStripButton("Zoom in", null, toolStripButton40_Click),
                toolStripButton41 = new ToolStripButton("Zoom out", null, toolStripButton41_Click),
                toolStripButton4 = new ToolStripButton("Clear", null, toolStripButton4_Click) { Enabled = false },
                colorButton = new ToolStripButton("Colour", null, button1_Click),
                colorBalanceButton = new ToolStripButton("Balance", null, button4_Click),
                Brightness = new ToolStripButton("Light", null, Brightness_Click));
            splitContainer1 = new SplitContainer { Dock = DockStyle.Fill, FixedPanel = FixedPanel.Panel2, Size = new Size(1024, 560), SplitterDistance = 704 };
            splitContainer1.Panel1.Controls.Add(panelpicturebox);
            splitContainer1.Panel2.Controls.AddRange(new Control[] { SideTabControl, sideStrip });

            activateBtn.Click += activateBtn_Click;
            buttonUpdate.Click += buttonUpdate_Click;
            buttonAbout.Click += buttonAbout_Click;
            button1.Click += button1_Click_1;
            chatNow.Click += chatNow_Click;
            button4.Click += button4_Click_1;
            button5.Click += button5_Click;
            header.MouseDown += mainForm_MouseDown;

            // Docked in reverse order: the header is on top, the split container fills the rest.
            Controls.AddRange(new Control[] { splitContainer1, toolStrip6, toolStrip9, toolStrip8, toolStrip7, toolStrip1, header });
            ClientSize = new Size(1024, 720);
            KeyPreview = true;
            Name = "Form1";
            StartPosition = FormStartPosition.CenterScreen;
            Text = "Image Editor";
            Load += Form1_Load;
            FormClosing += Form1_FormClosing;
            FormClosed += Form1_FormClosed;
            KeyDown += Form1_KeyDown;
            MouseDown += mainForm_MouseDown;

            // The update check's worker threads reach labelcheckupdate through Invoke, which Mono sends to
            // the control's own window only once it has one; it is made here, on this thread, though hidden.
            HandleCreated += (s, e) => labelcheckupdate.Handle.ToString();
            ResumeLayout(false);
            PerformLayout();
        }
    }
}

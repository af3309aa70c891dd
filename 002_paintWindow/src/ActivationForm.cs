/*
 * Shows a borderless window where the user enters a 16-character key across four boxes. The key is
 * then either registered online as a full licence or a trial is started, and the result is saved
 * in the application settings before the main Form1 window opens. The activate handlers check
 * connectivity and read the MAC address through InternetConnectionAndWebRequest, record the
 * attempt through SQLiteProcess, and split the server reply with ApplicationActivation. The four
 * MyTextBox controls share one paste handler that spreads a pasted key across them, and their
 * KeyPress handlers move focus between the groups. Exceptions in the handlers are caught, and most
 * are written to ErrorLog rather than shown.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using paintWindow.ApplicationRequirement;
using paintWindow.Antivirus;
using paintWindow.Connection;
using paintWindow.Controls;
using paintWindow.Logs;
namespace paintWindow
{
    /// <summary>
    /// The form has no border or title bar (FormBorderStyle.None), so ActivationForm_MouseDown
    /// supplies window dragging and the two small buttons supply minimize and close.
    /// </summary>
    public class ActivationForm : Form
    {
        /// <summary>
        /// Shared helper for the connectivity check, for the MAC address sent with both the key and
        /// trial requests, and for the HTTP GET of the registration URL.
        /// </summary>
        InternetConnectionAndWebRequest Internet_WebRequest = new InternetConnectionAndWebRequest();
        /// <summary>
        /// Splits a server reply into code, message and day-count fields (indexes 0, 1 and 2) and
        /// supplies the remaining-day counts for trial and full versions.
        /// </summary>
        ApplicationActivation Application_Activation = new ApplicationActivation();
        SQLiteProcess _SQLiteProcess = new SQLiteProcess();
        /// <summary>
        /// Holds the Form1 opened by the close button; instanceHasBeenClosed sets it back to null
        /// when that window closes.
        /// </summary>
        Form1 _MainBaseForm = null;
        /// <summary>
        /// Sent with HT_CAPTION, this non-client mouse-down message makes Windows treat a click on
        /// the form body as a click on a title bar, which starts a normal window move.
        /// </summary>
        public const int WM_NCLBUTTONDOWN = 0xA1;
        public const int HT_CAPTION = 0x2;


        /// <summary>
        /// P/Invoke into user32 for the drag code in ActivationForm_MouseDown: ReleaseCapture frees
        /// the mouse and SendMessage delivers the fake caption click.
        /// </summary>
        [System.Runtime.InteropServices.DllImportAttribute("user32.dll")]
        public static extern int SendMessage(IntPtr hWnd,
                         int Msg, int wParam, int lParam);
        [System.Runtime.InteropServices.DllImportAttribute("user32.dll")]
        public static extern bool ReleaseCapture();

        /// <summary>
        /// An exception from InitializeComponent is swallowed, so a failed layout leaves a partly
        /// built form instead of reaching the caller.
        /// </summary>
        public ActivationForm()
        {
            try
            {
                InitializeComponent();
            }
            catch
            {

            }

        }

        /// <summary>
        /// Kills the whole process at once instead of closing forms, so no FormClosing or
        /// FormClosed handlers run and any settings not yet saved are lost.
        /// </summary>
        private void quitBtn_Click(object sender, EventArgs e)
        {
            try
            {
                System.Diagnostics.Process.GetCurrentProcess().Kill();
            }

            catch
            {
            }
        }

        /// <summary>
        /// The purchase page is opened only after the connectivity check passes; without a
        /// connection the user gets a notice and nothing is launched. Exceptions are ignored
        /// without logging.
        /// </summary>
        private void buyNowBtn_Click(object sender, EventArgs e)
        {
            try
            {
                if (Internet_WebRequest.CheckInternet() == false)
                {
                    MessageBox.Show(this, "Please Check your internet connection and try again.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                else
                {
                    Desktop.Open(ExternalUrls.BuyNow);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// ReturnActivationKey returns the marker strings "No Value" or "Invalid Product Key" in
        /// place of a key, so these are matched before any network work. With a connection, the
        /// attempt is recorded in SQLite and the key and MAC are sent to the register URL. The
        /// reply is split into code, message and days, and only codes 1000 and 800 with a positive
        /// day count save a full licence and reopen Form1.
        /// </summary>
        private void activateFull_Click(object sender, EventArgs e)
        {
            string strKey = ReturnActivationKey();
            string strMACAddress = Internet_WebRequest.GetMacAddress();

            try
            {
                //Check Validation
                if (strKey == string.Format("No Value"))
                {
                    MessageBox.Show(this, "Please enter a product key and try again.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

                    ClearControls();
                    return;
                }
                if (strKey == string.Format("Invalid Product Key"))
                {
                    MessageBox.Show(this, "Sorry, the product key that you have entered is not valid. Please try again.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

                    ClearControls();
                    return;
                }

                // The cursor goes back to the default after the outer catch, so every path from
                // here, including logged exceptions, restores it.
                Cursor.Current = Cursors.WaitCursor;
                if (Internet_WebRequest.CheckInternet() == true)
                {
                    _SQLiteProcess.InserIntoFull();

                    // FullVersionRegister is a format string: {0} receives the dashed key and {1}
                    // the MAC address.
                    string strResponse = Internet_WebRequest.GetWebRequest(string.Format(ExternalUrls.FullVersionRegister, strKey, strMACAddress));

                    // Element 0 must parse as an integer, or Convert throws and the outer catch
                    // logs the failure, so no settings are written.
                    int intResponseCode = Convert.ToInt32(Application_Activation.ReturnResponseText(strResponse)[0].ToString());
                    string strResponseMessage = Application_Activation.ReturnResponseText(strResponse)[1].ToString();
                    string strDaysReamining = Application_Activation.ReturnResponseText(strResponse)[2].ToString();  
                    int _daysRemaining = 0;
                    // An empty days field leaves _daysRemaining at 0. For example, code 800 with
                    // "" as days takes the expired branch below even though ValidateKey has
                    // already shown the success text.
                    if (strDaysReamining != string.Empty && strDaysReamining !=null)
                    {
                         _daysRemaining = Convert.ToInt32(strDaysReamining);

                    }
                    // ValidateKey shows its message for every code, including the success text for
                    // 800 and 1000, before the settings below are written.
                    ValidateKey(intResponseCode, strResponseMessage);

                    // Worked case: a reply whose fields are 1000, a message and "30" stores
                    // ActDaysRemaining 30 and an expiry date 30 days after now.
                    if (intResponseCode == 1000 || intResponseCode == 800)
                    {
                        if (_daysRemaining > 0)
                        {
                            Properties.Settings.Default.ActDaysRemaining = _daysRemaining;
                            Properties.Settings.Default.ActVersionType = "Full";
                            Properties.Settings.Default.IsFirstRun = false;
                            Properties.Settings.Default.ActActivationDate = DateTime.Now;
                            Properties.Settings.Default.ActExpiryDate = DateTime.Now.AddDays(_daysRemaining);
                            Properties.Settings.Default.ActProductKey = strKey;
                            // Version point 2 marks a full licence; activateTrial_Click reads this
                            // value to pick ReturnFullVersionReaminingDays.
                            Properties.Settings.Default.ActVersionPoint = 2;

                            Properties.Settings.Default.Save();

                            // Walks OpenForms from the end because a closed form leaves the
                            // collection, and a forward index would skip the entry after it. Every
                            // open form not named Form1 is closed, this one included.
                            for (var i = Application.OpenForms.Count - 1; i >= 0; i--)
                            {
                                if (Application.OpenForms[i].Name != "Form1")
                                    Application.OpenForms[i].Close();
                            }

                            Form1 mfrm = new Form1();
                            mfrm.Show();

                            this.Close();
                        }
                        else
                        {
                           MessageBox.Show(_daysRemaining.ToString());
                            MessageBox.Show(this, "Your Product Validity has expired.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        }
                    }
                }
                else
                {
                    MessageBox.Show(this, "Please connect to internet and try again.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-btnActivateFullVersion_Click" + ex.Message);
            }

            Cursor.Current = Cursors.Default;
        }

        /// <summary>
        /// Turns a server code into a message box. Codes 700 and 900 replace the server text with a
        /// fixed invalid-key message, and 800 and 1000 with a fixed success message. Codes 300,
        /// 400, 500, 2000, 3000 and any unlisted code show strResponseMessage as received.
        /// </summary>
        public void ValidateKey(int intResponseCode, string strResponseMessage)
        {
            try
            {
                switch (intResponseCode)
                {
                    case 300:
                        MessageBox.Show(this, strResponseMessage, "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    case 400:
                        MessageBox.Show(this, strResponseMessage, "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    case 500:
                        MessageBox.Show(this, strResponseMessage, "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    case 700:
                        MessageBox.Show(this, "Sorry, the product key that you have entered is not valid. Please try again.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    case 800:

                        MessageBox.Show(this, "Your product has been activated successfully.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    case 900:

                        MessageBox.Show(this, "Sorry, the product key that you have entered is not valid. Please try again.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    case 1000:

                        MessageBox.Show(this, "Your product has been activated successfully.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    case 2000:
                        MessageBox.Show(this, strResponseMessage, "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    case 3000:
                        MessageBox.Show(this, strResponseMessage, "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                    default:
                        MessageBox.Show(this, strResponseMessage, "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                        break;
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-ValidateKey" + ex.Message);
            }
        }

        /// <summary>
        /// Joins the four boxes as AAAA-BBBB-CCCC-DDDD. For example, "AB12", "CD34", "EF56" and
        /// "GH78" give "AB12-CD34-EF56-GH78". It returns "No Value" if any box is empty and
        /// "Invalid Product Key" if all are filled but any length is not 4, such as "AB1".
        /// activateFull_Click compares against these exact strings.
        /// </summary>
        public string ReturnActivationKey()
        {
            string _result = "";

            if (!string.IsNullOrEmpty(myTextBox1.Text) && !string.IsNullOrEmpty(myTextBox2.Text) && !string.IsNullOrEmpty(myTextBox3.Text) && !string.IsNullOrEmpty(myTextBox4.Text))
            {
                if (myTextBox1.Text.Length == 4 && myTextBox2.Text.Length == 4 && myTextBox3.Text.Length == 4 && myTextBox4.Text.Length == 4)
                {
                    _result = myTextBox1.Text + '-' + myTextBox2.Text + '-' + myTextBox3.Text + '-' + myTextBox4.Text;
                    return _result;
                }
                else
                {
                    return "Invalid Product Key";
                }
            }
            else
            {
                return "No Value";
            }
        }

        /// <summary>
        /// Called by activateFull_Click after a key is rejected; it empties textBox1 to textBox4.
        /// </summary>
        public void ClearControls()
        {
            textBox1.Text = "";
            textBox2.Text = "";
            textBox3.Text = "";
            textBox4.Text = "";
        }

        /// <summary>
        /// Picks the day counter from the stored version point: 1 uses the trial count and 2 the
        /// full count. Any other value leaves _days at 0 and so shows the expired-trial message.
        /// Only with at least one day left and a working connection does it record the trial, ask
        /// the server for the remaining days and save them.
        /// </summary>
        private void activateTrial_Click(object sender, EventArgs e)
        {
            try
            {
                int _days = 0;

                switch (Properties.Settings.Default.ActVersionPoint)
                {
                    case 1:
                        _days = Application_Activation.ReturnTrialVersionReaminingDays();
                        break;
                    case 2:
                        _days = Application_Activation.ReturnFullVersionReaminingDays();
                        break;
                }

                if (_days < 1)
                {
                    MessageBox.Show(this, "Your 7 days trial period has been expired. We recommend you to buy full version of Lansatia Image Editor.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                else
                {
                    Cursor.Current = Cursors.WaitCursor;
                    if (Internet_WebRequest.CheckInternet() == true)
                    {
                        _SQLiteProcess.InsertIntoTrial();
                        try
                        {
                            string _systemUUID = Internet_WebRequest.GetMacAddress();
                            string _storageUUID = " ";
                            string _strUrl = string.Format(ExternalUrls.TrialDaysReamining, _systemUUID, _storageUUID);

                            // The server's count is written unchanged into the settings and used
                            // for the expiry date; for example, 5 gives an expiry five days after
                            // now.
                            int _remainingDays = Application_Activation.GetRemainingDays(_strUrl);

                            Properties.Settings.Default.ActDaysRemaining = _remainingDays;
                            Properties.Settings.Default.ActVersionType = "Trial";
                            Properties.Settings.Default.ActProductKey = "";
                            Properties.Settings.Default.ActActivationDate = DateTime.Now;
                            Properties.Settings.Default.ActExpiryDate = DateTime.Now.AddDays(_remainingDays);
                            // Version point 1 marks a trial for the switch at the top of this
                            // handler.
                            Properties.Settings.Default.ActVersionPoint = 1;

                            Properties.Settings.Default.Save();

                            // This form is closed before the new Form1 is created, the reverse of
                            // the order in the full-activation path.
                            this.Close();

                            Form1 mfrm = new Form1();

                            mfrm.Show();

                            return;
                        }
                        catch (Exception ex)
                        {
                            // Catches failures from the URL build, the request and the settings
                            // save. The outer catch therefore sees only failures from the
                            // day-count lookup and the connectivity check.
                            ErrorLog.CreateLogFile(ex.Message);
                        }
                    }
                    else
                    {
                        MessageBox.Show(this, "Please connect to internet and try again.", "Lansatia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-btnActivateTrialVersion_Click" + ex.Message);
            }

            Cursor.Current = Cursors.Default;
        }

        private void minimizeactivationfrom_Click(object sender, EventArgs e)
        {
            this.WindowState = FormWindowState.Minimized;
        }

        /// <summary>
        /// Leaving without activating opens a fresh Form1 and closes this form. The FormClosed
        /// subscription clears _MainBaseForm when that Form1 later closes.
        /// </summary>
        private void activationclose_Click(object sender, EventArgs e)
        {
            try
            {
                _MainBaseForm = new Form1();

                if (_MainBaseForm != null)
                {
                    _MainBaseForm.FormClosed += new FormClosedEventHandler(instanceHasBeenClosed);
                }

                _MainBaseForm.Show();
                this.Close();
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-BtnClose_Click" + ex.Message);
            }
        }

        private void instanceHasBeenClosed(object sender, FormClosedEventArgs e)
        {
            _MainBaseForm = null;
        }

        /// <summary>
        /// Shared by all four boxes. Text with exactly three dashes is split at them, for example
        /// "AB12-CD34-EF56-GH78", and the part lengths are checked later by ReturnActivationKey.
        /// Any other text is cut into four groups of 4 from its first 16 characters, for example
        /// "AB12CD34EF56GH78". Shorter text makes Substring throw, and that is logged.
        /// </summary>
        private void TxtLicense_Pasted(object sender, ClipboardEventArgs e)
        {
            try
            {
                string[] _strValidate = e.ClipBoardText.Split('-');
                if (_strValidate.Count() == 4)
                {
                    myTextBox1.Text = e.ClipBoardText.Split('-')[0];
                    myTextBox2.Text = e.ClipBoardText.Split('-')[1];
                    myTextBox3.Text = e.ClipBoardText.Split('-')[2];
                    myTextBox4.Text = e.ClipBoardText.Split('-')[3];
                }
                else
                {
                    myTextBox1.Text = e.ClipBoardText.Substring(0, 4);
                    myTextBox2.Text = e.ClipBoardText.Substring(4, 4);
                    myTextBox3.Text = e.ClipBoardText.Substring(8, 4);
                    myTextBox4.Text = e.ClipBoardText.Substring(12, 4);
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-TxtLicense_Pasted" + ex.Message);
            }
        }

        /// <summary>
        /// Typed characters are uppercased. Once the box holds 4 characters, the next key is
        /// swallowed and focus jumps to the second box, so the key that caused the jump is dropped,
        /// not carried over.
        /// </summary>
        private void myTextBox1_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                //if user presses backspace
                if (e.KeyChar == 8)
                {
                    if (myTextBox1.Text.Length > 0)
                        myTextBox2.Select(myTextBox2.Text.Length, 0);
                }
                else
                {
                    //convert it to uppercase 
                    e.KeyChar = char.ToUpper(e.KeyChar);
                    //if the length of the text in the first box is more than three
                    if (myTextBox1.Text.Length > 3)
                    {
                        //disable the key 
                        e.Handled = true;
                        //set focus to the next box
                        myTextBox2.Focus();
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-TxtLicense1_KeyPress" + ex.Message);
            }
        }

        /// <summary>
        /// Same cap and uppercase rule as the first box, moving forward to the third box. Backspace
        /// moves the caret to the end and, at the last character, moves focus back to the first
        /// box.
        /// </summary>
        private void myTextBox2_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                //if user presses backspace and if there is at least one character then focus
                //to the previous textbox
                if (e.KeyChar == 8 && myTextBox2.Text.Length > 0)
                {
                    //move the cursor at the end  of the text
                    myTextBox2.Select(myTextBox2.Text.Length, 0);
                    // KeyPress runs before the box applies the key, so Text still holds the
                    // character this backspace will delete; a length of 1 means the box is about
                    // to become empty.
                    if (myTextBox2.Text.Length == 1)
                        myTextBox1.Focus();
                }
                else
                {
                    //convert it to upper case
                    e.KeyChar = char.ToUpper(e.KeyChar);
                    //if the length       is more     than three
                    if (myTextBox2.Text.Length > 3)
                    {
                        //disable the key 
                        e.Handled = true;
                        //set focus to the next box
                        myTextBox3.Focus();
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-TxtLicense2_KeyPress" + ex.Message);
            }
        }

        /// <summary>
        /// Same rules as the second box, linking back to the second box and forward to the fourth.
        /// </summary>
        private void myTextBox3_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                //if user presses backspace and if there is at least one character then focus
                //to the previous textbox
                if (e.KeyChar == 8 && myTextBox3.Text.Length > 0)
                {
                    //move the cursor at the end  of the text
                    myTextBox3.Select(myTextBox3.Text.Length, 0);
                    if (myTextBox3.Text.Length == 1)
                        myTextBox2.Focus();
                }
                else
                {
                    //convert it to upper case
                    e.KeyChar = char.ToUpper(e.KeyChar);
                    //if the length is more     than three
                    if (myTextBox3.Text.Length > 3)
                    {   //disable the key 
                        e.Handled = true;
                        //set focus to the next box
                        myTextBox4.Focus();
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-TxtLicense3_KeyPress" + ex.Message);
            }
        }

        /// <summary>
        /// The last box caps input at 4 characters like the others but has no next box to move
        /// focus to.
        /// </summary>
        private void myTextBox4_KeyPress(object sender, KeyPressEventArgs e)
        {
            try
            {
                //if user presses backspace and if there is at least one character then focus
                //to the previous textbox
                if (e.KeyChar == 8 && myTextBox4.Text.Length > 0)
                {
                    //move the cursor at the end  of the text
                    myTextBox4.Select(myTextBox4.Text.Length, 0);
                    if (myTextBox4.Text.Length == 1)
                        myTextBox3.Focus();
                }
                else
                {
                    //convert it to upper case
                    e.KeyChar = char.ToUpper(e.KeyChar);
                    //if the length is more     than three
                    if (myTextBox4.Text.Length > 3)
                    {   //disable the key 
                        e.Handled = true;
                    }
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-TxtLicense4_KeyPress" + ex.Message);
            }
        }

        private void myTextBox4_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                if (e.KeyCode == Keys.Back)
                {
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("ActivationForm-myTextBox4_KeyDown" + ex.Message);
            }
        }

        /// <summary>
        /// A left-button press anywhere on the background moves the borderless window. Releasing
        /// the mouse capture and sending the caption mouse-down hands the drag to the window
        /// manager's own move loop.
        /// </summary>
        private void ActivationForm_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                ReleaseCapture();
                SendMessage(this.Handle, WM_NCLBUTTONDOWN, HT_CAPTION, 0);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Label label2;
        /// <summary>
        /// textBox1 to textBox4 are created with Visible false; the key the user enters is read
        /// from myTextBox1 to myTextBox4.
        /// </summary>
        private System.Windows.Forms.TextBox textBox1;
        private System.Windows.Forms.TextBox textBox2;
        private System.Windows.Forms.TextBox textBox3;
        private System.Windows.Forms.TextBox textBox4;
        private System.Windows.Forms.Button activateFull;
        private System.Windows.Forms.Button activateTrial;
        private System.Windows.Forms.Button quitBtn;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Button buyNowBtn;
        private System.Windows.Forms.Button minimizeactivationfrom;
        private System.Windows.Forms.Button activationclose;
        /// <summary>
        /// MyTextBox raises Pasted with the clipboard text, and each of the four boxes is wired to
        /// TxtLicense_Pasted in InitializeComponent.
        /// </summary>
        private paintWindow.Controls.MyTextBox myTextBox1;
        private paintWindow.Controls.MyTextBox myTextBox2;
        private paintWindow.Controls.MyTextBox myTextBox3;
        private paintWindow.Controls.MyTextBox myTextBox4;

        /// <summary>
        /// Wires the Click, KeyPress, KeyDown, Pasted and MouseDown handlers used above. The trial
        /// button is created hidden, and myTextBox4 is the only box with a KeyDown handler.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(paintWindow.ActivationForm));
            this.label2 = new System.Windows.Forms.Label();
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.textBox2 = new System.Windows.Forms.TextBox();
            this.textBox3 = new System.Windows.Forms.TextBox();
            this.textBox4 = new System.Windows.Forms.TextBox();
            this.activateFull = new System.Windows.Forms.Button();
            this.activateTrial = new System.Windows.Forms.Button();
            this.quitBtn = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.buyNowBtn = new System.Windows.Forms.Button();
            this.minimizeactivationfrom = new System.Windows.Forms.Button();
            this.activationclose = new System.Windows.Forms.Button();
            this.myTextBox4 = new paintWindow.Controls.MyTextBox();
            this.myTextBox3 = new paintWindow.Controls.MyTextBox();
            this.myTextBox2 = new paintWindow.Controls.MyTextBox();
            this.myTextBox1 = new paintWindow.Controls.MyTextBox();
            this.SuspendLayout();
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.BackColor = System.Drawing.Color.Transparent;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
            this.label2.ForeColor = System.Drawing.Color.White;
            this.label2.Location = new System.Drawing.Point(12, 60);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(394, 20);
            this.label2.TabIndex = 1;
            this.label2.Text = "Enter your 16 digits License key to activate the product";
            // 
            // textBox1
            // 
            this.textBox1.Location = new System.Drawing.Point(16, 12);
            this.textBox1.Multiline = true;
            this.textBox1.Name = "textBox1";
            this.textBox1.Size = new System.Drawing.Size(113, 31);
            this.textBox1.TabIndex = 2;
            this.textBox1.Visible = false;
            // 
            // textBox2
            // 
            this.textBox2.Location = new System.Drawing.Point(135, 12);
            this.textBox2.Multiline = true;
            this.textBox2.Name = "textBox2";
            this.textBox2.Size = new System.Drawing.Size(120, 31);
            this.textBox2.TabIndex = 3;
            this.textBox2.Visible = false;
            // 
            // textBox3
            // 
            this.textBox3.Location = new System.Drawing.Point(261, 12);
            this.textBox3.Multiline = true;
            this.textBox3.Name = "textBox3";
            this.textBox3.Size = new System.Drawing.Size(138, 31);
            this.textBox3.TabIndex = 5;
            this.textBox3.Visible = false;
            // 
            // textBox4
            // 
            this.textBox4.Location = new System.Drawing.Point(412, 49);
            this.textBox4.Multiline = true;
            this.textBox4.Name = "textBox4";
            this.textBox4.Size = new System.Drawing.Size(120, 31);
            this.textBox4.TabIndex = 4;
            this.textBox4.Visible = false;
            // 
            // activateFull
            // 
            this.activateFull.BackColor = System.Drawing.Color.Transparent;
            this.activateFull.BackgroundImage = global::paintWindow.Properties.Resources.btn_ie_active;
            this.activateFull.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.activateFull.Cursor = System.Windows.Forms.Cursors.Hand;
            this.activateFull.FlatAppearance.BorderSize = 0;
            this.activateFull.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.activateFull.Location = new System.Drawing.Point(99, 135);
            this.activateFull.Name = "activateFull";
            this.activateFull.Size = new System.Drawing.Size(169, 52);
            this.activateFull.TabIndex = 6;
            this.activateFull.UseVisualStyleBackColor = false;
            this.activateFull.Click += new System.EventHandler(this.activateFull_Click);
            // 
            // activateTrial
            // 
            this.activateTrial.BackColor = System.Drawing.Color.Transparent;
            this.activateTrial.BackgroundImage = global::paintWindow.Properties.Resources.btn_ie_trial_active;
            this.activateTrial.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.activateTrial.FlatAppearance.BorderSize = 0;
            this.activateTrial.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.activateTrial.Location = new System.Drawing.Point(402, 192);
            this.activateTrial.Name = "activateTrial";
            this.activateTrial.Size = new System.Drawing.Size(151, 49);
            this.activateTrial.TabIndex = 7;
            this.activateTrial.UseVisualStyleBackColor = false;
            this.activateTrial.Visible = false;
            this.activateTrial.Click += new System.EventHandler(this.activateTrial_Click);
            // 
            // quitBtn
            // 
            this.quitBtn.BackColor = System.Drawing.Color.Transparent;
            this.quitBtn.BackgroundImage = global::paintWindow.Properties.Resources.btn_ie_quit_active;
            this.quitBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.quitBtn.Cursor = System.Windows.Forms.Cursors.Hand;
            this.quitBtn.FlatAppearance.BorderSize = 0;
            this.quitBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.quitBtn.Location = new System.Drawing.Point(275, 135);
            this.quitBtn.Name = "quitBtn";
            this.quitBtn.Size = new System.Drawing.Size(152, 52);
            this.quitBtn.TabIndex = 8;
            this.quitBtn.UseVisualStyleBackColor = false;
            this.quitBtn.Click += new System.EventHandler(this.quitBtn_Click);
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.BackColor = System.Drawing.Color.Transparent;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F);
            this.label3.ForeColor = System.Drawing.Color.White;
            this.label3.Location = new System.Drawing.Point(90, 204);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(144, 20);
            this.label3.TabIndex = 9;
            this.label3.Text = "Don\'t Have a Key ?";
            // 
            // buyNowBtn
            // 
            this.buyNowBtn.BackColor = System.Drawing.Color.Transparent;
            this.buyNowBtn.BackgroundImage = global::paintWindow.Properties.Resources.notification_buynow;
            this.buyNowBtn.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.buyNowBtn.Cursor = System.Windows.Forms.Cursors.Hand;
            this.buyNowBtn.FlatAppearance.BorderSize = 0;
            this.buyNowBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.buyNowBtn.ForeColor = System.Drawing.Color.Coral;
            this.buyNowBtn.Location = new System.Drawing.Point(256, 190);
            this.buyNowBtn.Name = "buyNowBtn";
            this.buyNowBtn.Size = new System.Drawing.Size(134, 51);
            this.buyNowBtn.TabIndex = 10;
            this.buyNowBtn.UseVisualStyleBackColor = false;
            this.buyNowBtn.Click += new System.EventHandler(this.buyNowBtn_Click);
            // 
            // minimizeactivationfrom
            // 
            this.minimizeactivationfrom.BackColor = System.Drawing.Color.Transparent;
            this.minimizeactivationfrom.BackgroundImage = global::paintWindow.Properties.Resources.new_mini_main;
            this.minimizeactivationfrom.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.minimizeactivationfrom.Cursor = System.Windows.Forms.Cursors.Hand;
            this.minimizeactivationfrom.FlatAppearance.BorderSize = 0;
            this.minimizeactivationfrom.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.minimizeactivationfrom.Location = new System.Drawing.Point(466, 18);
            this.minimizeactivationfrom.Name = "minimizeactivationfrom";
            this.minimizeactivationfrom.Size = new System.Drawing.Size(42, 23);
            this.minimizeactivationfrom.TabIndex = 13;
            this.minimizeactivationfrom.UseVisualStyleBackColor = false;
            this.minimizeactivationfrom.Click += new System.EventHandler(this.minimizeactivationfrom_Click);
            // 
            // activationclose
            // 
            this.activationclose.BackColor = System.Drawing.Color.Transparent;
            this.activationclose.BackgroundImage = global::paintWindow.Properties.Resources.notification_close;
            this.activationclose.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.activationclose.Cursor = System.Windows.Forms.Cursors.Hand;
            this.activationclose.FlatAppearance.BorderSize = 0;
            this.activationclose.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.activationclose.Location = new System.Drawing.Point(507, 14);
            this.activationclose.Name = "activationclose";
            this.activationclose.Size = new System.Drawing.Size(49, 31);
            this.activationclose.TabIndex = 14;
            this.activationclose.UseVisualStyleBackColor = false;
            this.activationclose.Click += new System.EventHandler(this.activationclose_Click);
            // 
            // myTextBox4
            // 
            this.myTextBox4.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F);
            this.myTextBox4.Location = new System.Drawing.Point(402, 96);
            this.myTextBox4.Multiline = true;
            this.myTextBox4.Name = "myTextBox4";
            this.myTextBox4.Size = new System.Drawing.Size(118, 33);
            this.myTextBox4.TabIndex = 18;
            this.myTextBox4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.myTextBox4.Pasted += new System.EventHandler<paintWindow.Controls.ClipboardEventArgs>(this.TxtLicense_Pasted);
            this.myTextBox4.KeyDown += new System.Windows.Forms.KeyEventHandler(this.myTextBox4_KeyDown);
            this.myTextBox4.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.myTextBox4_KeyPress);
            // 
            // myTextBox3
            // 
            this.myTextBox3.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F);
            this.myTextBox3.Location = new System.Drawing.Point(262, 96);
            this.myTextBox3.Multiline = true;
            this.myTextBox3.Name = "myTextBox3";
            this.myTextBox3.Size = new System.Drawing.Size(128, 33);
            this.myTextBox3.TabIndex = 17;
            this.myTextBox3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.myTextBox3.Pasted += new System.EventHandler<paintWindow.Controls.ClipboardEventArgs>(this.TxtLicense_Pasted);
            this.myTextBox3.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.myTextBox3_KeyPress);
            // 
            // myTextBox2
            // 
            this.myTextBox2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F);
            this.myTextBox2.Location = new System.Drawing.Point(135, 96);
            this.myTextBox2.Multiline = true;
            this.myTextBox2.Name = "myTextBox2";
            this.myTextBox2.Size = new System.Drawing.Size(120, 33);
            this.myTextBox2.TabIndex = 16;
            this.myTextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.myTextBox2.Pasted += new System.EventHandler<paintWindow.Controls.ClipboardEventArgs>(this.TxtLicense_Pasted);
            this.myTextBox2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.myTextBox2_KeyPress);
            // 
            // myTextBox1
            // 
            this.myTextBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F);
            this.myTextBox1.Location = new System.Drawing.Point(16, 96);
            this.myTextBox1.Multiline = true;
            this.myTextBox1.Name = "myTextBox1";
            this.myTextBox1.Size = new System.Drawing.Size(113, 33);
            this.myTextBox1.TabIndex = 15;
            this.myTextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.myTextBox1.Pasted += new System.EventHandler<paintWindow.Controls.ClipboardEventArgs>(this.TxtLicense_Pasted);
            this.myTextBox1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.myTextBox1_KeyPress);
            // 
            // ActivationForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImage = global::paintWindow.Properties.Resources.img_bg;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.ClientSize = new System.Drawing.Size(564, 253);
            this.Controls.Add(this.myTextBox4);
            this.Controls.Add(this.myTextBox3);
            this.Controls.Add(this.myTextBox2);
            this.Controls.Add(this.myTextBox1);
            this.Controls.Add(this.activationclose);
            this.Controls.Add(this.minimizeactivationfrom);
            this.Controls.Add(this.buyNowBtn);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.quitBtn);
            this.Controls.Add(this.activateTrial);
            this.Controls.Add(this.activateFull);
            this.Controls.Add(this.textBox3);
            this.Controls.Add(this.textBox4);
            this.Controls.Add(this.textBox2);
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.label2);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "ActivationForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ActivationForm";
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.ActivationForm_MouseDown);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

    }
}

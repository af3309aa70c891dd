/*
 * Downloads update files into the application folder while showing progress, then records the new
 * version, backs up the database file and hands over to the downloaded file. The constructor
 * builds the URL list from the type, queues every URL and starts the first download. Each
 * successful completion calls DownloadFile again, which dequeues the next URL, until the queue is
 * empty and the finishing steps run. The fields type, ver, FileName and client carry state between
 * those asynchronous callbacks. The cancel button and the X label both stop the running download
 * and close the window.
 */
using paintWindow.Classes.Connection;
using paintWindow.Connection;
using paintWindow.Logs;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Net;
using System.Windows.Forms;

namespace paintWindow.Windows
{
    public class Updateversions : Form
    {
        /// <summary>
        /// URLs still waiting to download; DownloadFile takes one from the front each time it is
        /// called.
        /// </summary>
        private Queue<string> _downloadUrls = new Queue<string>();
        /// <summary>
        /// Kept so the completion handler can pass the same type and version to the next
        /// DownloadFile call.
        /// </summary>
        private String type;
        private String ver;
        /// <summary>
        /// The last path segment of the most recently dequeued URL, which is the file the finishing
        /// step opens.
        /// </summary>
        private String FileName = "";
        private IEnumerable<string> updateUrls;
        /// <summary>
        /// A new client is made for each download, and both handlers are attached to that instance.
        /// </summary>
        private WebClient client;

        private IContainer components = null;
        private Button btndownloadesighn;
        private ProgressBar progressBar1;
        private Label lblFileName;
        private Panel panel1;
        private PictureBox pictureBox2;
        private PictureBox pictureBox1;
        private Label label1;
        private Label label2;
        private Label label4;
        private Label lblupdate;
        private Label label3;
        private Label lblbyte;

        /// <summary>
        /// The download starts from here, so the form's controls must already exist; that is why
        /// InitializeComponent runs first.
        /// </summary>
        public Updateversions(String type, String version)
        {
            InitializeComponent();
            this.type = type;
            ver = version;
            loadUrl(type);
            downloadFile(updateUrls, type, version);
        }

        /// <summary>
        /// Only the type "software", in any letter case, sets a list, and that list holds one URL.
        /// </summary>
        public void loadUrl(String type)
        {
            if (type.ToLower() == "software")
                updateUrls = new List<string>
                    {
                          ExternalUrls.updateSoftUrl
                    };
        }

        private void downloadFile(IEnumerable<string> urls, String type, String version)
        {
            foreach (var url in urls)
            {
                _downloadUrls.Enqueue(url);
            }
            progressBar1.Visible = true;
            lblFileName.Visible = true;
            DownloadFile(type, version);
        }

        private void DownloadFile(String type, String version)
        {
            if (_downloadUrls.Any())
            {
                client = new WebClient();
                client.DownloadProgressChanged += client_DownloadProgressChanged;
                client.DownloadFileCompleted += client_DownloadFileCompleted;
                var url = _downloadUrls.Dequeue();
                // Takes everything after the last slash: "a/b/setup.exe" gives "setup.exe", and a
                // URL with no slash gives the whole string, since -1 + 1 is 0.
                FileName = url.Substring(url.LastIndexOf("/") + 1);
                if (type.ToLower() == "software")
                {
                    // Saves the file into the application's base folder under that name.
                    client.DownloadFileAsync(new Uri(url),
                        AppDomain.CurrentDomain.BaseDirectory + FileName);
                }
                lblFileName.Text = "New Version: " + version;
            }
            else
            {
                // Reached only when the queue is empty, after every queued download has completed
                // without error.
                try
                {
                    DataConnection d = new DataConnection();
                    if (type.ToLower() == "software")
                    {
                        // Single quotes are doubled to keep the version inside the SQL string
                        // literal, and a null version becomes empty. Any failure here is
                        // swallowed, so the backup still runs.
                        d.UpdateQuery("update setting set Softversion='" + (version ?? "").Replace("'", "''") + "' ");
                    }
                }
                catch { }

                string source = AppDomain.CurrentDomain.BaseDirectory + "ixlania.sqlite";

                // The backup copy goes into a Backup folder under the user's ApplicationData path.
                // A later backup overwrites an earlier one because the overwrite flag is true.
                string destination = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Lansatia Software Inc", "Lansatia_ImageEditor", "Backup");
                if (System.IO.Directory.Exists(destination))
                {
                    System.IO.File.Copy(source, System.IO.Path.Combine(destination, "ixlania.sqlite"), true);
                }
                else
                {
                    // CreateDirectory also creates any missing parent folders.
                    System.IO.Directory.CreateDirectory(destination);
                    System.IO.File.Copy(source, System.IO.Path.Combine(destination, "ixlania.sqlite"), true);
                }
                MessageBox.Show("You must be restart your application to install updates.", "LansaTia Image Editor", MessageBoxButtons.OK, MessageBoxIcon.Information);
                // Opens the file from the last download, using the name FileName still holds.
                ApplicationRequirement.Desktop.Open(AppDomain.CurrentDomain.BaseDirectory + FileName);
                // Ends every process returned for any of four name forms.
                Process[] vshostExeProcesses = Process.GetProcessesByName("Painting.vshost.exe");
                foreach (Process p in vshostExeProcesses)
                {
                    p.Kill();
                }
                Process[] vshostProcesses = Process.GetProcessesByName("Painting.vshost");
                foreach (Process p in vshostProcesses)
                {
                    p.Kill();
                }
                Process[] paintingExeProcesses = Process.GetProcessesByName("Painting.exe");
                foreach (Process p in paintingExeProcesses)
                {
                    p.Kill();
                }
                Process[] paintingProcesses = Process.GetProcessesByName("Painting");
                foreach (Process p in paintingProcesses)
                {
                    p.Kill();
                }
                this.Close();
            }
        }

        private void client_DownloadFileCompleted(object sender, AsyncCompletedEventArgs e)
        {
            // A cancelled or failed download installs nothing: the user has been told, or is told here.
            if (e.Cancelled) return;
            if (e.Error != null)
            {
                ErrorLog.CreateLogFile("Update Version-Download" + e.Error.Message);
                MessageBox.Show("Update failed: " + e.Error.Message);
                this.Close();
                return;
            }
            // Continues the chain: the next URL starts downloading, or, when none is left, the
            // finishing steps run.
            DownloadFile(type, ver);
        }

        private static double ConvertBytesToMegabytes(double bytes)
        {
            // For example, 5,242,880 bytes becomes 5,242,880 / 1024 / 1024 = 5.
            return (bytes / 1024f) / 1024f;
        }

        private void client_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            double receive = e.BytesReceived;
            double total = e.TotalBytesToReceive;
            // With no length sent the total is unknown (-1), and no share is shown.
            double percentage = total > 0 ? receive / total * 100 : 0;

            string totalMB = Convert.ToDecimal(ConvertBytesToMegabytes(total)).ToString("00.00");
            string receiveMB = Convert.ToDecimal(ConvertBytesToMegabytes(receive)).ToString("00.00");
            string receivePercentage = Convert.ToDecimal(percentage).ToString("00.00");

            lblbyte.Text = "Total: " + totalMB + " MB "
                + " Received: " + receiveMB + " MB "
                + " Download: " + receivePercentage + " %";
            // The cast drops the fraction. The bar keeps its default 0 to 100 range, which matches
            // the percentage.
            progressBar1.Value = (int)percentage;
        }

        private void btndownloadesighn_Click(object sender, EventArgs e)
        {
            try
            {
                // The null check covers a window closed before any client was made. After a
                // cancel, the completion handler sees Cancelled and does nothing more.
                client?.CancelAsync();
                MessageBox.Show("Update cancel by user!");
                this.Close();
            }
            catch { }
        }

        private void label4_Click(object sender, EventArgs e)
        {
            try
            {
                WindowState = FormWindowState.Minimized;
            }
            catch { }
        }

        private void label2_Click(object sender, EventArgs e)
        {
            try
            {
                client?.CancelAsync();
                MessageBox.Show("Update cancel by user!");
                this.Close();
            }
            catch { }
        }

        /// <summary>
        /// Exceptions thrown by Load handlers are logged under this prefix and are not rethrown.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            try
            {
                base.OnLoad(e);
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("Update Version-OnLoad" + ex.Message);
            }
        }

        /// <summary>
        /// Finds the screen whose working area reaches furthest right and puts the window in its
        /// bottom-right corner. For example, with right edges 1920 and 3840 it picks the second
        /// screen and sets Left to 3840 minus Width.
        /// </summary>
        private void ShowBottomRight()
        {
            // Get primary screen
            Screen sc = Screen.AllScreens[0];
            try
            {
                // Iterate through all screens
                foreach (Screen s in Screen.AllScreens)
                {
                    // Check if screen is right of 'sc'
                    if (s.WorkingArea.Right > sc.WorkingArea.Right)
                        sc = s;
                }
            }
            catch (Exception ex)
            {
                ErrorLog.CreateLogFile("Notification-ShowBottomRight" + ex.Message);
            }
            Left = sc.WorkingArea.Right - Width;
            Top = sc.WorkingArea.Bottom - Height;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the borderless 402 by 159 window. It holds a dark title strip with a logo, a
        /// title, a "_" minimize label and an "X" close label, plus the progress bar, the status
        /// labels and the cancel image button, and it wires the click handlers.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(Updateversions));
            this.progressBar1 = new ProgressBar();
            this.lblFileName = new Label();
            this.panel1 = new Panel();
            this.label4 = new Label();
            this.lblupdate = new Label();
            this.label1 = new Label();
            this.label2 = new Label();
            this.pictureBox2 = new PictureBox();
            this.pictureBox1 = new PictureBox();
            this.label3 = new Label();
            this.lblbyte = new Label();
            this.btndownloadesighn = new Button();
            this.panel1.SuspendLayout();
            ((ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // progressBar1
            // 
            this.progressBar1.BackColor = Color.White;
            this.progressBar1.Location = new Point(6, 95);
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new Size(392, 19);
            this.progressBar1.TabIndex = 1;
            // 
            // lblFileName
            // 
            this.lblFileName.AutoSize = true;
            this.lblFileName.BackColor = Color.Transparent;
            this.lblFileName.ForeColor = Color.White;
            this.lblFileName.Location = new Point(9, 132);
            this.lblFileName.Name = "lblFileName";
            this.lblFileName.Size = new Size(0, 13);
            this.lblFileName.TabIndex = 2;
            // 
            // panel1
            // 
            this.panel1.BackColor = Color.FromArgb(64, 64, 64);
            this.panel1.Controls.Add(this.label4);
            this.panel1.Controls.Add(this.lblupdate);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.label2);
            this.panel1.Controls.Add(this.pictureBox2);
            this.panel1.Controls.Add(this.pictureBox1);
            this.panel1.Location = new Point(-2, 1);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(404, 28);
            this.panel1.TabIndex = 3;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.BackColor = Color.Transparent;
            this.label4.Cursor = Cursors.Hand;
            this.label4.Font = new Font("Microsoft Sans Serif", 16F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label4.ForeColor = Color.White;
            this.label4.Location = new Point(356, -6);
            this.label4.Name = "label4";
            this.label4.Size = new Size(24, 26);
            this.label4.TabIndex = 7;
            this.label4.Text = "_";
            this.label4.Click += new EventHandler(this.label4_Click);
            // 
            // lblupdate
            // 
            this.lblupdate.AutoSize = true;
            this.lblupdate.BackColor = Color.Transparent;
            this.lblupdate.Font = new Font("Microsoft Sans Serif", 11F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.lblupdate.ForeColor = SystemColors.MenuHighlight;
            this.lblupdate.Location = new Point(198, 6);
            this.lblupdate.Name = "lblupdate";
            this.lblupdate.Size = new Size(61, 18);
            this.lblupdate.TabIndex = 4;
            this.lblupdate.Text = "Update";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.BackColor = Color.Transparent;
            this.label1.Font = new Font("Microsoft Sans Serif", 12F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label1.ForeColor = Color.White;
            this.label1.Location = new Point(53, 4);
            this.label1.Name = "label1";
            this.label1.Size = new Size(144, 20);
            this.label1.TabIndex = 3;
            this.label1.Text = "LansaTia Image Editor";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Cursor = Cursors.Hand;
            this.label2.Font = new Font("Microsoft Sans Serif", 10F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
            this.label2.ForeColor = Color.White;
            this.label2.Location = new Point(384, 3);
            this.label2.Name = "label2";
            this.label2.Size = new Size(18, 17);
            this.label2.TabIndex = 6;
            this.label2.Text = "X";
            this.label2.Click += new EventHandler(this.label2_Click);
            // 
            // pictureBox2
            // 
            this.pictureBox2.BackgroundImage = paintWindow.Properties.Resources.lansatia_logo;
            this.pictureBox2.BackgroundImageLayout = ImageLayout.Zoom;
            this.pictureBox2.Location = new Point(3, 3);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new Size(54, 24);
            this.pictureBox2.TabIndex = 5;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new Size(58, 28);
            this.pictureBox1.TabIndex = 4;
            this.pictureBox1.TabStop = false;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.BackColor = Color.Transparent;
            this.label3.Font = new Font("Microsoft Sans Serif", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.label3.ForeColor = Color.White;
            this.label3.Location = new Point(3, 32);
            this.label3.Name = "label3";
            this.label3.Size = new Size(85, 15);
            this.label3.TabIndex = 4;
            this.label3.Text = "Please wait.....";
            // 
            // lblbyte
            // 
            this.lblbyte.AutoSize = true;
            this.lblbyte.BackColor = Color.Transparent;
            this.lblbyte.Font = new Font("Microsoft Sans Serif", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.lblbyte.ForeColor = Color.White;
            this.lblbyte.Location = new Point(3, 66);
            this.lblbyte.Name = "lblbyte";
            this.lblbyte.Size = new Size(85, 15);
            this.lblbyte.TabIndex = 5;
            this.lblbyte.Text = "Please wait.....";
            // 
            // btndownloadesighn
            // 
            this.btndownloadesighn.BackColor = Color.Transparent;
            this.btndownloadesighn.BackgroundImage = paintWindow.Properties.Resources.cancel;
            this.btndownloadesighn.Cursor = Cursors.Hand;
            this.btndownloadesighn.FlatAppearance.BorderSize = 0;
            this.btndownloadesighn.FlatStyle = FlatStyle.Flat;
            this.btndownloadesighn.Location = new Point(315, 126);
            this.btndownloadesighn.Name = "btndownloadesighn";
            this.btndownloadesighn.Size = new Size(73, 25);
            this.btndownloadesighn.TabIndex = 0;
            this.btndownloadesighn.UseVisualStyleBackColor = false;
            this.btndownloadesighn.Click += new EventHandler(this.btndownloadesighn_Click);
            // 
            // Updateversions
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.BackColor = Color.SteelBlue;
            this.BackgroundImageLayout = ImageLayout.Stretch;
            this.ClientSize = new Size(402, 159);
            this.Controls.Add(this.lblbyte);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.lblFileName);
            this.Controls.Add(this.progressBar1);
            this.Controls.Add(this.btndownloadesighn);
            this.FormBorderStyle = FormBorderStyle.None;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.Name = "Updateversions";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Update";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            ((ISupportInitialize)(this.pictureBox2)).EndInit();
            ((ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}

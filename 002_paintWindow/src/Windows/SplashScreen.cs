/*
 * Keeps at most one borderless, topmost start-up window in a static field, showing the product
 * name and a status line. ShowSplashScreen creates it, SetStatus changes the line, and CloseForm
 * closes it and clears the field so that it may be shown again. Each change is painted at once.
 */
using System.Drawing;
using System.Windows.Forms;

namespace SplashScreen
{
    /// <summary>
    /// The start-up window with a status line. It lives on the calling thread and paints
    /// itself on every status change, so the caller may sleep between steps.
    /// </summary>
    public class SplashScreen : Form
    {
        /// <summary>
        /// Null while no splash is open, which turns SetStatus and CloseForm into no-ops.
        /// </summary>
        private static SplashScreen _splash;
        private readonly Label lblStatus;

        private SplashScreen()
        {
            FormBorderStyle = FormBorderStyle.None;
            StartPosition = FormStartPosition.CenterScreen;
            ShowInTaskbar = false;
            TopMost = true;
            BackColor = Color.White;
            Size = new Size(420, 160);
            Controls.Add(new Label { Text = Application.ProductName, Font = new Font(Font.FontFamily, 16, FontStyle.Bold), Location = new Point(20, 30), AutoSize = true });
            lblStatus = new Label { Location = new Point(20, 110), Size = new Size(380, 24) };
            Controls.Add(lblStatus);
        }

        public static void ShowSplashScreen()
        {
            // A call while one is open keeps the existing window.
            if (_splash != null) return;
            _splash = new SplashScreen();
            _splash.Show();
            Repaint();
        }

        public static void SetStatus(string status)
        {
            if (_splash == null) return;
            _splash.lblStatus.Text = status;
            Repaint();
        }

        public static void CloseForm()
        {
            if (_splash == null) return;
            _splash.Close();
            _splash = null;
        }

        private static void Repaint()
        {
            // Refresh paints at once, and DoEvents then handles queued window messages before the
            // caller carries on.
            _splash.Refresh();
            Application.DoEvents();
        }
    }
}

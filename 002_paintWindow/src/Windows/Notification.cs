/*
 * Builds a small, fixed, topmost window centred on the screen that tells the user the licence has
 * expired and offers one Close button.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace paintWindow.Windows
{
    /// <summary>
    /// The licence-expired notice: its text and a Close button.
    /// </summary>
    public class Notification : Form
    {
        public Notification()
        {
            Text = Application.ProductName;
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            StartPosition = FormStartPosition.CenterScreen;
            // TopMost keeps the notice above the editor and other windows.
            TopMost = true;
            ClientSize = new Size(340, 120);
            Controls.Add(new Label { Text = "Your licence has expired. Please buy or activate the full version to keep saving your pictures.", Location = new Point(16, 16), Size = new Size(308, 50) });
            Button close = new Button { Text = "Close", Location = new Point(252, 80) };
            // Close sets no DialogResult here, so a caller using ShowDialog gets Cancel.
            close.Click += (sender, e) => Close();
            Controls.Add(close);
        }
    }
}

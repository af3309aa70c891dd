/*
 * Builds a fixed dialog centred on its parent that shows the product name, the version and a
 * licence line passed in by the caller; one OK button closes it.
 */
using System.Drawing;
using System.Windows.Forms;

namespace paintWindow.Windows
{
    /// <summary>
    /// The about box: product name, version and the licence line it is given.
    /// </summary>
    public class about : Form
    {
        public about(string licenceText)
        {
            Text = "About " + Application.ProductName;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(360, 150);
            Controls.Add(new Label { Text = Application.ProductName + "\nVersion " + Application.ProductVersion + "\n\n" + licenceText, Location = new Point(16, 16), Size = new Size(328, 80) });
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Location = new Point(268, 110) };
            Controls.Add(ok);
            // OK is both the accept and the cancel button, so Enter and Escape each close the box
            // with DialogResult.OK.
            AcceptButton = CancelButton = ok;
        }
    }
}

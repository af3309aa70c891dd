using System;
using System.Windows.Forms;

namespace paintWindow.Controls
{
    public class ClipboardEventArgs : EventArgs
    {
        public string ClipBoardText { get; private set; }

        public ClipboardEventArgs(string clipBoardText)
        {
            ClipBoardText = clipBoardText;
        }
    }

    /// <summary>
    /// A TextBox that hands a paste to its Pasted handler instead of inserting the text, so the
    /// activation form can split a whole key over its four boxes.
    /// </summary>
    public class MyTextBox : TextBox
    {
        private const int WM_PASTE = 0x302;

        public event EventHandler<ClipboardEventArgs> Pasted;

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_PASTE) OnPasted();
            else base.WndProc(ref m);
        }

        // Mono's TextBox pastes Ctrl+V and Shift+Insert itself without a WM_PASTE message.
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (keyData == (Keys.Control | Keys.V) || keyData == (Keys.Shift | Keys.Insert))
            {
                OnPasted();
                return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        private void OnPasted()
        {
            if (Pasted != null && Clipboard.ContainsText())
                Pasted(this, new ClipboardEventArgs(Clipboard.GetText()));
        }
    }
}

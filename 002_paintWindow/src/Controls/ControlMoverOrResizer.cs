using System;
using System.Drawing;
using System.Windows.Forms;

namespace ControlManager
{
    /// <summary>
    /// Lets the mouse move a control (drag inside it) or resize it (drag its right or bottom edge).
    /// </summary>
    public static class ControlMoverOrResizer
    {
        private const int EdgeSize = 6;
        private static Point _grab;
        private static Size _startSize;
        private static bool _moving, _resizeWidth, _resizeHeight;

        public static void Init(Control control)
        {
            control.MouseDown += (sender, e) =>
            {
                if (e.Button != MouseButtons.Left) return;
                _grab = e.Location;
                _startSize = control.Size;
                _resizeWidth = e.X >= control.Width - EdgeSize;
                _resizeHeight = e.Y >= control.Height - EdgeSize;
                _moving = !_resizeWidth && !_resizeHeight;
            };
            control.MouseUp += (sender, e) => { _moving = _resizeWidth = _resizeHeight = false; };
            control.MouseMove += (sender, e) =>
            {
                if (_moving)
                {
                    control.Location = new Point(control.Left + e.X - _grab.X, control.Top + e.Y - _grab.Y);
                }
                else if (_resizeWidth || _resizeHeight)
                {
                    if (_resizeWidth) control.Width = Math.Max(EdgeSize * 2, _startSize.Width + e.X - _grab.X);
                    if (_resizeHeight) control.Height = Math.Max(EdgeSize * 2, _startSize.Height + e.Y - _grab.Y);
                }
                else
                {
                    bool right = e.X >= control.Width - EdgeSize, bottom = e.Y >= control.Height - EdgeSize;
                    control.Cursor = right && bottom ? Cursors.SizeNWSE : right ? Cursors.SizeWE : bottom ? Cursors.SizeNS : Cursors.SizeAll;
                }
            };
        }
    }
}

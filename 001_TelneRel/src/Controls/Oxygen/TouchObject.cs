using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.Controls.Oxygen
{
    /// <summary>Where a touch is, in the control's coordinates.</summary>
    public class WMTouchEventArgs : EventArgs
    {
        public int LocationX { get; set; }
        public int LocationY { get; set; }
    }

    /// <summary>
    /// Stand-in for Windows touch input (WM_TOUCH), which this platform does not have: a window
    /// cannot be registered for touch, no message is a touch message, and no touch event is
    /// raised, so the controls answer the mouse alone.
    /// </summary>
    public class TouchObject : ITouchObject
    {
        public TouchObject(Control control)
        {
        }

        public event EventHandler<WMTouchEventArgs> TouchDown;
        public event EventHandler<WMTouchEventArgs> TouchUp;
        public event EventHandler<WMTouchEventArgs> TouchMove;

        public bool Registry(IntPtr handle) { return false; }
        public bool Unregistry(IntPtr handle) { return false; }
        public bool Decode(ref Message m) { return false; }
    }
}

/*
 * Touch source contract: register or unregister a window handle, decode a window message passed by
 * reference, and raise touch down, up and move events.
 */
using System;
using System.Windows.Forms;

namespace TelneRel.Controls.Oxygen
{
    public interface ITouchObject
    {
        event EventHandler<WMTouchEventArgs> TouchDown;
        event EventHandler<WMTouchEventArgs> TouchUp;
        event EventHandler<WMTouchEventArgs> TouchMove;
        bool Registry(IntPtr handle);
        bool Unregistry(IntPtr handle);

        bool Decode(ref Message m);
    }
}

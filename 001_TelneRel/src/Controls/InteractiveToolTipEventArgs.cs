using System;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    /// <summary>
    /// Delegate for InteractiveToolTip event.
    /// </summary>
    public delegate void InteractiveToolTipEventHandler(object sender, InteractiveToolTipEventArgs e);

    /// <summary>Data of an InteractiveToolTip event; the event carries none.</summary>
    public class InteractiveToolTipEventArgs : EventArgs
    {
    }
}

/*
 * Declares a slider orientation, whose Description attributes repeat the member names, and the
 * handler signature for fader value changes, which carries FaderEventArgs.
 */
using System;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Design;

namespace TelneRel.Controls.Oxygen
{
    public enum SliderOrientation
    {
        [Description("Vertical")]
        Vertical,
        [Description("Horizontal")]
        Horizontal
    }

    /// <summary>
    /// Delegate for <see cref="Fader"/> value changed event.
    /// </summary>
    public delegate void FaderValueChangedHandler(object sender, FaderEventArgs e);
}

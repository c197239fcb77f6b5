using System;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Design;

namespace TelneRel.Controls.Oxygen
{
    /// <summary>
    /// Delegate for <see cref="Slider"/> value changed event.
    /// </summary>
    public delegate void SliderValueChangedHandler(object sender, SliderEventArgs e);
}

/*
 * Declares the knob value-change handler, two interfaces for alternative and parent colors, and a
 * pressed mode that chooses back or border; PressedMode.Back is 0 and Border is 1.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Design;

namespace TelneRel.Controls.Oxygen
{
    /// <summary>
    /// Delegate for <see cref="Knob"/> value changed event.
    /// </summary>
    public delegate void KnobValueChangedHandler(object sender, KnobEventArgs e);

    public interface IAlternativeColor
    {
        Color AlternativeColor { get; set; }
    }

    public interface IParentColor
    {
        Color ParentColor { get; set; }
    }

    public enum PressedMode
    {
        Back,
        Border,
    }
}

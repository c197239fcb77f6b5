/*
 * Lets a control expose a readable and writable background color.
 */
using System.Drawing;

namespace TelneRel.Controls.Oxygen
{
    public interface IBackColor
    {
        Color BackColor { get; set; }
    }
}

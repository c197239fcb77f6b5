/*
 * Clock display style, single or blend, and a time format whose Description attributes hold the
 * matching format pattern.
 */
using System.Windows.Forms;
using System.ComponentModel;
using System.Design;

namespace TelneRel.Controls.Oxygen
{
    public enum ClockStyle
    {
        SingleStyle,
        BlendStyle
    }

    public enum ClockTimeFormat
    {
        [Description("HH:mm:ss")]
        HHmmss,
        [Description("mm.ss.ff")]
        mmssff
    }
}

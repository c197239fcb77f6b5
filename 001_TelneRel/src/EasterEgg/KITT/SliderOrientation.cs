/*
 * Internal slider orientation, with the member names repeated as Description attributes.
 */
namespace TelneRel.EasterEgg.KITT
{
    using System.ComponentModel;
    using System.Design;

    internal enum SliderOrientation
    {
        [Description("Vertical")]
        Vertical,
        [Description("Horizontal")]
        Horizontal
    }
}

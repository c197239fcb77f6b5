/*
 * Selects input or output channels; the Description attributes give the display labels.
 */
namespace TelneRel.Controls
{
    public enum ButtonAudioChannelsMode
    {
        [System.ComponentModel.Description("Ch IN")]
        In = 0,

        [System.ComponentModel.Description("Ch OUT")]
        Out = 1,
    }
}

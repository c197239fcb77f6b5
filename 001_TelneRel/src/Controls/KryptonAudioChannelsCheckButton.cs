using System;
using System.Collections.Generic;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    /// <summary>
    /// One channel button of a KryptonAudioChannelsPanel: an input or an output, with the indexes of
    /// the channels on the other side it is connected to.
    /// </summary>
    public class KryptonAudioChannelsCheckButton : KryptonCheckButton
    {
        public KryptonAudioChannelsCheckButton(int index, ButtonAudioChannelsMode mode)
        {
            Index = index;
            Mode = mode;
            Channels = new List<int>();
            Width = 72;
            Text = mode.GetDescription() + " " + (index + 1);
        }

        public int Index { get; private set; }

        public ButtonAudioChannelsMode Mode { get; private set; }

        /// <summary>The connected channels of the other side, in the order they were connected.</summary>
        public List<int> Channels { get; set; }

        /// <summary>The connected channels joined by '+', as the panel writes them; empty when there are none.</summary>
        public string AudioChannel
        {
            get { return Channels == null ? string.Empty : string.Join("+", Channels); }
        }

        /// <summary>
        /// Where the lines of the connections start, one for each, spread over the side that faces
        /// the other column (the right side of an input, the left side of an output), in the
        /// panel's coordinates.
        /// </summary>
        public Point[] PinPosition
        {
            get
            {
                int count = Math.Max(1, Channels == null ? 0 : Channels.Count);
                int x = Mode == ButtonAudioChannelsMode.In ? Right : Left;
                Point[] pins = new Point[count];
                for (int i = 0; i < count; i++)
                    pins[i] = new Point(x, Top + Height * (i + 1) / (count + 1));
                return pins;
            }
        }
    }
}

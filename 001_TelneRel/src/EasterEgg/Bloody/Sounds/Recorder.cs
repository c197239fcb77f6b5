using System.Windows.Forms;
using System;

namespace TelneRel.EasterEgg.Bloody.Sounds
{
    /// <summary>
    /// Fill AudioBytes with new incoming data.
    /// </summary>
    /// <param name="data">Pointer to data.</param>
    /// <param name="size">Number of bytes that pointed by ptr.</param>
    internal delegate void BufferFillEventHandler(IntPtr data, int size);
}

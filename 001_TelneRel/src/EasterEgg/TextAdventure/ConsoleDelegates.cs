using System.Drawing;

namespace TelneRel.EasterEgg.TextAdventure
{
    /// <summary>
    /// Handles a message for the console.
    /// </summary>
    /// <param name="message">Message.</param>
    internal delegate void ConsoleEventHanlder(string message);

    /// <summary>
    /// Handles a line written to the console in the given color.
    /// </summary>
    /// <param name="message">Message.</param>
    /// <param name="c">Color of the text.</param>
    internal delegate void ConsoleWritelineHandler(string message, Color c);
}

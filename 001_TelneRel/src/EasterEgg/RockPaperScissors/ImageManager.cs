using System.Collections.Generic;

namespace TelneRel.EasterEgg.RockPaperScissors
{
    static partial class ImageManager
    {
        /// <summary>
        /// Shared process-wide, and null until something assigns it.
        /// </summary>
        static Dictionary<string, string> images;

        /// <summary>
        /// The hands by their letter, as base64 PNG. The hand art is not here: each is a blank
        /// 30x30 placeholder, the size the panel draws.
        /// </summary>
        static void InitializeImages()
        {
            const string blank = "iVBORw0KGgoAAAANSUhEUgAAAB4AAAAeCAYAAAA7MK6iAAAAGklEQVR42u3BMQEAAADCoPVP7W8GoAAAAOANDi4AAbR3yWEAAAAASUVORK5CYII=";
            images = new Dictionary<string, string> { { "r", blank }, { "p", blank }, { "s", blank } };
        }
    }
}

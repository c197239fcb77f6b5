using System.Collections.Generic;

namespace TelneRel.EasterEgg.RockPaperScissors
{
    static partial class ImageManager
    {
        /// <summary>
        /// Shared process-wide, and null until something assigns it.
        /// </summary>
        static Dictionary<string, string> images;
    }
}

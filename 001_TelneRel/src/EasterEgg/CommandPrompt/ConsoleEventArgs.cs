/*
 * Event data carrying an optional text payload; Content is set only by the string constructor and
 * stays null otherwise.
 */
using System;

namespace TelneRel.EasterEgg.CommandPrompt
{
    internal class ConsoleEventArgs : EventArgs
    {
        #region Ctr
        public ConsoleEventArgs()
        {
        }
        public ConsoleEventArgs(string content)
        {
            Content = content;
        }
        #endregion

        #region Properties
        public string Content { get; private set; }
        #endregion
    }
}

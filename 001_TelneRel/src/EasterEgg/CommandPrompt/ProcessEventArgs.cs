/*
 * Carries process output text, a numeric code, or both, to event handlers.
 */
namespace TelneRel.EasterEgg.CommandPrompt
{
    #region using directives

    using System;

    #endregion using directives

    #region class ProcessEventArgs

    class ProcessEventArgs : EventArgs
    {
        #region Constructors

        public ProcessEventArgs() : base() { }
        public ProcessEventArgs(string content)
            : base()
        {
            Content = content;
        }
        public ProcessEventArgs(int code)
            : base()
        {
            Code = code;
        }
        public ProcessEventArgs(string content, int code)
            : base()
        {
            Content = content;
            Code = code;
        }

        #endregion Constructors

        #region Properties

        public String Content { get; private set; }
        /// <summary>
        /// Nullable, so a missing code stays null and is told apart from a code of 0; the
        /// parameterless and text-only constructors leave it null.
        /// </summary>
        public int? Code { get; private set; }

        #endregion Properties
    }

    #endregion class ProcessEventArgs
}

using System.ComponentModel;

namespace TelneRel.Logger
{
    /// <summary>
    /// Discribe log types.
    /// </summary>
    public enum ENUM_LogType
    {
        /// <summary>
        /// No description text.
        /// </summary>
        [Description("NONE")]
        NONE = 0,

        /// <summary>
        /// Information.
        /// </summary>
        [Description("INFO")]
        INFO = 1,

        /// <summary>
        /// Critical error.
        /// </summary>
        [Description("ERROR")]
        ERROR = 2,

        /// <summary>
        /// Bytes received via TCP/IP.
        /// </summary>
        [Description("RECEIVED")]
        RECEIVED = 4,

        /// <summary>
        /// Bytes sent via TCP/IP.
        /// </summary>
        [Description("SENT")]
        SENT = 8,

        /// <summary>
        /// Critical exception error.
        /// </summary>
        [Description("EXCEPTION")]
        EXCEPTION = 16,

        /// <summary>
        /// Client connect/disconnect.
        /// </summary>
        [Description("TCPIP")]
        TCPIP = 32,

        /// <summary>
        /// Information for debug (release)
        /// </summary>
        [Description("DEBUG")]
        DEBUG = 64,

        /// <summary>
        /// Information for debug (all binary file).
        /// </summary>
        [Description("DEBUG VERBOSE")]
        DEBUG_VERBOSE = 128,

        /// <summary>
        /// Warning  
        /// </summary>
        [Description("WARNING")]
        WARNING = 256
    }
}

using System.ComponentModel;

namespace EmailWrapper
{
    /// <summary>
    /// The Description text is the protocol name as shown, "IMAP" or "POP3", not the member name.
    /// </summary>
    public enum EmailType
    {
        /// <summary>
        /// The IMAP (Internet Message Access Protocol) server protocol
        /// </summary>
        [Description("IMAP")]
        Imap, 
        /// <summary>
        /// The POP3 (Post Office Protocol) server protocol.
        /// </summary>
        [Description("POP3")]
        Pop3
    }
}

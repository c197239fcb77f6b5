namespace TelneRel.Controls
{
    /// <summary>
    /// Mode of the word wrapping.
    /// </summary>
    public enum WordWrapMode
    {
        /// <summary>
        /// Word wrapping around the control width.
        /// </summary>
        WordWrapControlWidth,

        /// <summary>
        /// Word wrapping around the preferred width.
        /// </summary>
        WordWrapPreferredWidth,

        /// <summary>
        /// Character wrapping around the control width.
        /// </summary>
        CharWrapControlWidth,

        /// <summary>
        /// Character wrapping around the preferred width.
        /// </summary>
        CharWrapPreferredWidth,

        /// <summary>
        /// Custom wrapping.
        /// </summary>
        Custom,
    }
}

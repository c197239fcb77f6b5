namespace TelneRel.Controls
{
    /// <summary>
    /// Visible states of line
    /// </summary>
    /// <remarks>
    /// Hidden.
    /// Visible.
    /// Start of hidden text block.
    /// </remarks>
    public enum VisibleState : byte
    {
        /// <summary>
        /// Line is visible.
        /// </summary>
        Visible,

        /// <summary>
        /// This line is start of invisible block
        /// </summary>
        StartOfHiddenBlock,

        /// <summary>
        /// Line is invisible
        /// </summary>
        Hidden,
    }
}

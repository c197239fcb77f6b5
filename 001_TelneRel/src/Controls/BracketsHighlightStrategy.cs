namespace TelneRel.Controls
{
    /// <summary>
    /// Strategy for the highlighting of brackets.
    /// </summary>
    public enum BracketsHighlightStrategy
    {
        /// <summary>
        /// Standard strategy.
        /// </summary>
        Strategy1,

        /// <summary>
        /// Strategy used for the files with long lines.
        /// </summary>
        Strategy2,
    }
}

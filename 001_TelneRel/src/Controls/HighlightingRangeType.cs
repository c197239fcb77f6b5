namespace TelneRel.Controls
{
    /// <summary>
    /// Type (range) of the highlighting.
    /// </summary>
    public enum HighlightingRangeType
    {
        /// <summary>
        /// Bottom changed rows text.
        /// </summary>
        ChangedRange,

        /// <summary>
        /// All visible text.
        /// </summary>
        VisibleRange,

        /// <summary>
        /// All text.
        /// </summary>
        AllTextRange,
    }
}

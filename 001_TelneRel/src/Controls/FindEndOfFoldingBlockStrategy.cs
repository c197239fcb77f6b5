namespace TelneRel.Controls
{
    /// <summary>
    /// Strategy for find folding markers used for the definition folding blocks.
    /// </summary>
    public enum FindEndOfFoldingBlockStrategy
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

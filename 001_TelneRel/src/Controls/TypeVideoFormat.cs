namespace TelneRel.Controls
{
    /// <summary>
    /// Format for the format indicator
    /// </summary>
    public enum TypeVideoFormat
    {
        /// <summary>
        /// narrow is 0 and so the default TypeVideoFormat.
        /// </summary>
        narrow, wide
    }
}

namespace TelneRel.Controls
{
    /// <summary>
    /// Marker of indent.
    /// </summary>
    public enum IndentMarker
    {
        /// <summary>
        /// No marker.
        /// </summary>
        None,

        /// <summary>
        /// Increased indent.
        /// </summary>
        Increased,

        /// <summary>
        /// Decreased indent.
        /// </summary>
        Decreased,
    }
}

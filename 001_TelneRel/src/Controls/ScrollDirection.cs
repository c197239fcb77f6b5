namespace TelneRel.Controls
{
    using System;

    /// <summary>
    /// Scrollbar enable directions.
    /// </summary>
    [Flags]
    public enum ScrollDirection : ushort
    {
        /// <summary>
        /// Scrolling is disabled.
        /// </summary>
        None = 0,

        /// <summary>
        /// Left scrolling is enabled.
        /// </summary>
        Left = 1,

        /// <summary>
        /// Right scrolling is enabled.
        /// </summary>
        Right = 2,

        /// <summary>
        /// Up scrolling is enabled.
        /// </summary>
        Up = 4,

        /// <summary>
        /// Down scrolling is enabled.
        /// </summary>
        Down = 8,
    }
}

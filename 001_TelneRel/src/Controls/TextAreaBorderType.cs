namespace TelneRel.Controls
{
    using System;

    /// <summary>
    /// Type of the border of the control.
    /// </summary>
    public enum TextAreaBorderType
    {
        /// <summary>
        /// No border.
        /// </summary>
        None,

        /// <summary>
        /// Single border.
        /// </summary>
        Single,

        /// <summary>
        /// Without border but with shadow.
        /// </summary>
        Shadow,
    }
}

namespace TelneRel.Controls
{
    using System;

    /// <summary>
    /// Type of the preview panel
    /// </summary>
    public enum TypePreviewPanel
    {
        /// <summary>
        /// Values are 0, 1 and 2 in order; Editor is the default.
        /// </summary>
        Editor, Static, Crop
    }
}

namespace TelneRel.Controls
{
    /// <summary>
    /// Toggle style
    /// </summary>
    public enum ToggleStyle
    {
        /// <summary>
        /// Square shape style.
        /// </summary>
        Square,

        /// <summary>
        /// Circle shape style.
        /// </summary>
        Circle
    }

    /// <summary>
    /// Oriantation of the Toggle.
    /// </summary>
    public enum ToggleOrientation
    {
        /// <summary>
        /// Left oriantation.
        /// </summary>
        Left,
        /// <summary>
        /// Right oriantation.
        /// </summary>
        Right
    }

    /// <summary>
    /// Automation mode of the Toggle.
    /// </summary>
    public enum ToggleAutomationMode
    {
        /// <summary>
        /// No Automation mode.
        /// </summary>
        None,

        /// <summary>
        /// Slide Automation mode.
        /// </summary>
        Slide
    }
}

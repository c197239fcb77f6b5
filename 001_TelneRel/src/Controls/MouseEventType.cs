namespace TelneRel.Controls
{
    /// <summary>
    /// Mouse event types.
    /// </summary>
    public enum MouseEventType
    {
        /// <summary>
        /// NoMouse is 0, so an unset value means no mouse event.
        /// </summary>
        NoMouse,
        MouseDown,
        MouseMove,
        MouseWheel,
        MouseUp
    }
}

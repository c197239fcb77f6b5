namespace TelneRel.Controls
{
    /// <summary>
    /// Editor Box Status.
    /// </summary>
    public enum EditorBoxStatus
    {
        /// <summary>
        /// No status.
        /// </summary>
        None,

        /// <summary>
        /// Play status.
        /// </summary>
        Play,

        /// <summary>
        /// Pause status.
        /// </summary>
        Pause,

        /// <summary>
        /// Stop status.
        /// </summary>
        Stop,

        /// <summary>
        /// Locked status.
        /// </summary>
        Locked
    }
}

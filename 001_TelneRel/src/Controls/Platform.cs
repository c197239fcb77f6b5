namespace TelneRel.Controls
{
    /// <summary>
    /// Hardware platform type.
    /// </summary>
    public enum Platform
    {
        /// <summary>
        /// X86 platform.
        /// </summary>
        X86,

        /// <summary>
        /// X64 platform.
        /// </summary>
        X64,

        /// <summary>
        /// Unknown platform.
        /// </summary>
        Unknown,
    }
}

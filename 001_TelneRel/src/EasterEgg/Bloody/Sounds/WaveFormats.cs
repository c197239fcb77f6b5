namespace TelneRel.EasterEgg.Bloody.Sounds
{
    /// <summary>
    /// The Wave formats enumeration.
    /// </summary>
    internal enum WaveFormats
    {
        /// <summary>
        /// Values are explicit, 1 and 3; default(WaveFormats) is 0, which names no member.
        /// </summary>
        Pcm = 1,
        Float = 3
    }
}

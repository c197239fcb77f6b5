namespace TelneRel.EasterEgg.DigitalClock
{
    /// <summary>
    /// Playing states of the player.
    /// </summary>
    internal enum EnumPlayingState
    {
        /// <summary>
        /// Stopped is 0, the default state.
        /// </summary>
        Stopped,
        Running,
        Paused
    }
}

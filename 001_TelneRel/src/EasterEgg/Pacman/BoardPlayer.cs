namespace TelneRel.EasterEgg.Pacman
{
    /// <summary>
    /// Player to identify.
    /// </summary>
    internal enum BoardPlayer
    {
        /// <summary>
        /// Player1 is 0 and the default.
        /// </summary>
        Player1,
        Player2,
    }
}

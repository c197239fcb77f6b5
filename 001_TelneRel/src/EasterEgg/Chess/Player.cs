namespace TelneRel.EasterEgg.Chess
{
    /// <summary>
    /// A player in a game.
    /// </summary>
    internal enum Player
    {
        /// <summary>
        /// BLACK is 0 and so the default Player.
        /// </summary>
        BLACK,
        WHITE,
    }
}

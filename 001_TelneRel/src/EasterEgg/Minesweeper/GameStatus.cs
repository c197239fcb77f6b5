namespace TelneRel.EasterEgg.Minesweeper
{
    /// <summary>
    /// The three possible states of a game: in progress, over and won or lost.
    /// </summary>
    internal enum GameStatus
    {
        /// <summary>
        /// InProgress is 0, so an unset status reads as in progress.
        /// </summary>
        InProgress,
        Failed,
        Completed
    }
}

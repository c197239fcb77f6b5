namespace TelneRel.EasterEgg.TicTacToe
{
    /// <summary>
    /// Handles a player move.
    /// </summary>
    /// <param name="sender">The sender.</param>
    /// <param name="args">The <see cref="PlayerMovedArgs"/> instance containing the event data.</param>
    internal delegate void PlayerMovedHandler(object sender, PlayerMovedArgs args);
}

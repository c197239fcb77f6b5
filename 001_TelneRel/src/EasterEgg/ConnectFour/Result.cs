namespace TelneRel.EasterEgg.ConnectFour
{
    /// <summary>
    /// <para>Possible results while playing Connect Four.</para>
    /// </summary>
    internal enum Result
    {
        /// <summary>
        /// Drawn is 0, so an unset Result reads as a draw.
        /// </summary>
        Drawn,
        PlayerWin,
        CPUWin,
    }
}

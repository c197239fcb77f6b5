namespace TelneRel.EasterEgg.Uno
{
    /// <summary>
    /// Colors of any card.
    /// </summary>
    internal enum CardColor
    {
        Red,
        Blue,
        Yellow,
        Green,
        /// <summary>
        /// Wild is 4; the four plain colors take 0 to 3.
        /// </summary>
        Wild,
    }
}

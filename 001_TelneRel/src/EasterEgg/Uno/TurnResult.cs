namespace TelneRel.EasterEgg.Uno
{
    /// <summary>
    /// Result of any turn.
    /// </summary>
    internal enum TurnResult
    {
        /// <summary>
        /// GameStart is 0 and so the default TurnResult.
        /// </summary>
        GameStart,
        PlayedCard,
        Skip,
        DrawTwo,
        Attacked,
        ForceDraw,
        ForceDrawPlay,
        WildCard,
        WildDrawFour,
        Reversed,
    }
}

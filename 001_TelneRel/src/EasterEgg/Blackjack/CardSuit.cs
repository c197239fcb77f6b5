namespace TelneRel.EasterEgg.Blackjack
{
    /// <summary>
    /// The suit of a card.
    /// </summary>
    internal enum CardSuit
    {
        /// <summary>
        /// Spades is 0, the default suit.
        /// </summary>
        Spades,
        Diamonds,
        Hearts,
        Clubs
    }
}

namespace TelneRel.EasterEgg.Battleships
{
    /// <summary>
    /// A direction to display a ship.
    /// </summary>
    internal enum Direction
    {
        /// <summary>
        /// Horizontal is 0 and so the default Direction.
        /// </summary>
        Horizontal,
        Vertical
    }
}

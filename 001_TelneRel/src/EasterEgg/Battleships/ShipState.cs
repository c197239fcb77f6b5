namespace TelneRel.EasterEgg.Battleships
{
    /// <summary>
    /// The state of a ship.
    /// </summary>
    internal enum ShipState
    {
        /// <summary>
        /// None is 0, so a new array of ShipState starts filled with None.
        /// </summary>
        None,
        Exist,
        Hit
    }
}

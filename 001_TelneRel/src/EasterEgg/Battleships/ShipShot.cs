namespace TelneRel.EasterEgg.Battleships
{
    /// <summary>
    /// A possible result of a shot from the player.
    /// </summary>
    internal enum ShipShot
    {
        /// <summary>
        /// Missed is 0, the default ShipShot value.
        /// </summary>
        Missed,
        Hit,
        Sunk
    }
}

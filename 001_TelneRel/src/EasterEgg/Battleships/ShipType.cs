namespace TelneRel.EasterEgg.Battleships
{
    /// <summary>
    /// The possible types of ships.
    /// </summary>
    internal enum ShipType
    {
        Destroyer = 2,
        Submarine = 3,
        /// <summary>
        /// Submarine and Cruiser both equal 3, so they compare equal and ToString of 3 may return
        /// either name.
        /// </summary>
        Cruiser = 3,
        Battleship = 4,
        Carrier = 5
    }
}

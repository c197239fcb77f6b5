namespace TelneRel.EasterEgg.Battleships
{
    /// <summary>
    /// The direction the computer follows while attacking a ship.
    /// </summary>
    internal enum ComputerDirection
    {
        /// <summary>
        /// Undefined is 0, the value an unset field holds.
        /// </summary>
        Undefined,
        Horizontal,
        Vertical
    }
}

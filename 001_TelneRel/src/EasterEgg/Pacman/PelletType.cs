namespace TelneRel.EasterEgg.Pacman
{
    /// <summary>
    /// A pellet type.
    /// </summary>
    internal enum PelletType
    {
        /// <summary>
        /// RegularPellet is 0, the default.
        /// </summary>
        RegularPellet,
        PowerPellet,
    }
}

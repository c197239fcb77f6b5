namespace TelneRel.EasterEgg.StarWars
{
    /// <summary>
    /// Raised when the starfield has been updated.
    /// </summary>
    /// <param name="sf">Updated starfield.</param>
    internal delegate void StarfieldUpdated(Starfield sf);
}

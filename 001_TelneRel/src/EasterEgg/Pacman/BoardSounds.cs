namespace TelneRel.EasterEgg.Pacman
{
    /// <summary>
    /// Sounds used during a game.
    /// </summary>
    internal enum BoardSounds
    {
        GhostEat,
        PacmanEat,
        FruitEat,
        PelletEat,
        FreeMan,
        GameIntro,
        BackgroundSiren,
        BackgroundInvincibility,
        /// <summary>
        /// None is last (8), not 0, so the default BoardSounds is GhostEat.
        /// </summary>
        None,
    }
}

namespace TelneRel.EasterEgg.Pacman
{
    /// <summary>
    /// A character's invincibility state.
    /// </summary>
    internal enum CharacterInvincibility
    {
        /// <summary>
        /// Invincible is 0, so an unset state reads as invincible.
        /// </summary>
        Invincible,
        Vulnerable,
    }
}

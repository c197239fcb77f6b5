namespace TelneRel.EasterEgg.Pacman
{
    /// <summary>
    /// <para>Movement state of a character.</para>
    /// </summary>
    internal enum CharacterState
    {
        /// <summary>
        /// Moving is 0, so an unset state reads as moving.
        /// </summary>
        Moving,
        Stopped,
    }
}

namespace TelneRel.EasterEgg.Pacman
{
    /// <summary>
    /// <para>Possible directions for a character.</para>
    /// </summary>
    internal enum CharacterDirection
    {
        Left,
        Right,
        Down,
        Up,
        /// <summary>
        /// None is 4, not 0; the default CharacterDirection is Left.
        /// </summary>
        None,
    }
}

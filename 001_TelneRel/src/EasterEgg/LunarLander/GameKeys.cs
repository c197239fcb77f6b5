namespace TelneRel.EasterEgg.LunarLander
{
    /// <summary>
    /// To allow more than one file to resolve the required game key
    /// </summary>
    [System.Flags]
    internal enum GameKeys
    {
        /// <summary>
        /// Values run 0 to 6 in declaration order, so Up is also the default value.
        /// </summary>
        Up,
        Down,
        Left,
        Right,
        Space,
        X,
        Unknown
    }
}

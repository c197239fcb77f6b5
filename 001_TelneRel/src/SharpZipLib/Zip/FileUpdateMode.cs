namespace TelneRel.SharpZipLib.Zip
{
    /// <summary>
    /// Defines facilities for updating archives.
    /// </summary>
    public enum FileUpdateMode
    {
        /// <summary>
        /// A safe save/modification using a temporary file is performed.
        /// </summary>
        Safe,

        /// <summary>
        /// Direct modification is performed.
        /// </summary>
        Direct,
    }
}

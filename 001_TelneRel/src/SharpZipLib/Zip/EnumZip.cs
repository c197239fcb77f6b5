namespace TelneRel.SharpZipLib.Zip
{
    #region Enumerations

    /// <summary>
    /// Determines how entries are tested to see if they should use Zip64 extensions or not.
    /// </summary>
    public enum UseZip64
    {
        /// <summary>
        /// Zip64 will not be forced on entries during processing.
        /// </summary>
        /// <remarks>An entry can have this overridden if required <see cref="ZipEntry.ForceZip64"></see></remarks>
        Off,

        /// <summary>
        /// Zip64 should always be used.
        /// </summary>
        On,

        /// <summary>
        /// #ZipLib will determine use based on entry values when added to archive.
        /// </summary>
        Dynamic
    }

    /// <summary>
    /// The kind of compression used for an entry in an archive.
    /// </summary>
    public enum CompressionMethod
    {
        /// <summary>
        /// A direct copy of the file contents is held in the archive.
        /// </summary>
        Stored = 0,

        /// <summary>
        /// Common Zip compression method using a sliding dictionary 
        /// of up to 32KB and secondary compression from Huffman/Shannon-Fano trees.
        /// </summary>
        Deflated = 8,

        /// <summary>
        /// Member values are the method codes stored in entry headers, and renumbering any of them
        /// would misread existing archives. Deflate64 is deflate with a 64 KB window instead of the
        /// 32 KB one.
        /// </summary>
        Deflate64 = 9,

        /// <summary>
        /// An extension to Zip compression using dictionary based compression methods.
        /// </summary>
        BZip2 = 11,

        /// <summary>
        /// Method 99 does not name a compression scheme. It marks an AES-encrypted entry, and the
        /// method actually used is recorded in that entry's AES extra data.
        /// </summary>
        WinZipAES = 99
    }

    /// <summary>
    /// Known possible operations during testing
    /// </summary>
    public enum TestOperation
    {
        /// <summary>
        /// Setting up testing.
        /// </summary>
        Initialising,

        /// <summary>
        /// Testing an individual entries header
        /// </summary>
        EntryHeader,

        /// <summary>
        /// Testing an individual entries data
        /// </summary>
        EntryData,

        /// <summary>
        /// Testing an individual entry has completed.
        /// </summary>
        EntryComplete,

        /// <summary>
        /// Running miscellaneous tests
        /// </summary>
        MiscellaneousTests,

        /// <summary>
        /// Testing is complete
        /// </summary>
        Complete
    } ;

    /// <summary>
    /// Status returned returned by test handler.
    /// </summary>
    public enum TestStrategy
    {
        /// <summary>
        /// Stop on the first error.
        /// </summary>
        FindFirstError,

        /// <summary>
        /// Look for all errors.
        /// </summary>
        FindAllErrors,
    }
    #endregion

    #region ZipFile Delegates

    /// <summary>
    /// ZipTestResultHandler delegate.
    /// </summary>
    /// <param name="status"></param>
    /// <param name="message"></param>
    public delegate void ZipTestResultHandler(TestStatus status, string message);

    #endregion
}

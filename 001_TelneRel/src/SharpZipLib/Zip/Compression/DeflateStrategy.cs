namespace TelneRel.SharpZipLib.Zip.Compression
{
    /// <summary>
    /// Strategies for deflater.
    /// </summary>
    public enum DeflateStrategy
    {
        /// <summary>
        /// The default strategy.
        /// </summary>
        Default = 0,

        /// <summary>
        /// Strategy for data produced by a filter.
        /// </summary>
        Filtered = 1,

        /// <summary>
        /// Force Huffman coding only.
        /// </summary>
        HuffmanOnly = 2
    }
}

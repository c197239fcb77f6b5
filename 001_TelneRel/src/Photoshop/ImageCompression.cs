namespace TelneRel.Photoshop
{
    /// <summary>
    /// Images compression.
    /// </summary>
    public enum ImageCompression
    {
        /// <summary>
        /// Raw image data.
        /// </summary>
        Raw = 0,

        /// <summary>
        /// PackBits RLE compression.
        /// </summary>
        Rle = 1,

        /// <summary>
        /// ZIP compression without prediction.
        /// </summary>
        Zip = 2,

        /// <summary>
        /// ZIP with prediction compression.
        /// </summary>
        ZipPrediction = 3
    }
}

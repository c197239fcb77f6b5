using System;

namespace TelneRel.SharpZipLib.Zip
{
    #region ExtraData Handling

    /// <summary>
    /// This class is used to retrieve specific types of <see cref="ITaggedData">tagged data</see>,
    /// typically this is of use for <see cref="AES"/> and <see cref="NTFSTaggedData"/>.
    /// </summary>
    internal interface ITaggedDataFactory
    {
        /// <summary>
        /// Create a <see cref="ITaggedData">tagged data</see> object.
        /// </summary>
        /// <param name="tag">The tag ID to find.</param>
        /// <param name="data">The data to search.</param>
        /// <param name="offset">The offset to begin extracting data from.</param>
        /// <param name="count">The number of bytes to extract.</param>
        /// <returns></returns>
        ITaggedData Create(Int16 tag, Byte[] data, Int32 offset, Int32 count);
    }
    #endregion
}

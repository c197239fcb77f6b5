using System;
using System.IO;

namespace TelneRel.SharpZipLib.Zip
{
    /// <summary>
    /// IArchiveStorage defines the contract required by ZipFile to update, modify or work on Zip archives.
    /// </summary>
    /// <remarks>
    /// For examples <see cref="FileUpdateMode"/>.
    /// </remarks>
    public interface IArchiveStorage
    {
        /// <summary>
        /// Get the <see cref="FileUpdateMode"></see> for this storage.
        /// </summary>
        FileUpdateMode UpdateMode { get; }

        /// <summary>
        /// Get a temporary output <see cref="Stream"></see> for performing updates on.
        /// </summary>
        Stream GetTemporaryOutput();

        /// <summary>
        /// Convert a temporary <see cref="Stream"></see> to its final form.
        /// </summary>
        Stream ConvertTemporaryToFinal();

        /// <summary>
        /// Make a temporary copy of the passed in <see cref="Stream"></see>.
        /// </summary>
        Stream MakeTemporaryCopy(Stream stream);

        /// <summary>
        /// Return a <see cref="Stream"></see> suitable for performing direct updates on the original source.
        /// </summary>
        Stream OpenForDirectUpdate(Stream stream);

        /// <summary>
        /// Dispose of this instance.
        /// </summary>
        void Dispose();
    }
}

using System.IO;

namespace TelneRel.SharpZipLib.Zip
{
    /// <summary>
    /// Represents a source of data that can be evaluated multiple times.
    /// </summary>
    public interface IStaticDataSource
    {
        /// <summary>
        /// Get a <see cref="Stream"></see> containing the data.
        /// </summary>
        /// <returns>Returns a <see cref="Stream"></see> containing the data.</returns>
        Stream GetSource();
    }
}

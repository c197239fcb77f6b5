using System;
using System.IO;

namespace TelneRel.SharpZipLib.Zip
{
    /// <summary>
    /// Provides a dynamic <see cref="Stream"></see> of data.
    /// </summary>
    public interface IDynamicDataSource
    {
        /// <summary>
        /// Returns a <see cref="Stream"></see> for the use of a <see cref="ZipEntry"></see>
        /// </summary>
        /// <param name="entry">The <see cref="ZipEntry"></see> to return a source for.</param>
        /// <param name="name">The name of the entry.</param>
        /// <returns>Returns a <see cref="Stream"></see> to source the data required for the entry.</returns>
        Stream GetSource(ZipEntry entry, String name);
    }
}

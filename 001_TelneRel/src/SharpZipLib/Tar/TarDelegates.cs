using System;

namespace TelneRel.SharpZipLib.Tar
{
    #region EventArgs & Handlers

    /// <summary>
    /// Used on TarInputStream & TarOutputStream to provide the current TarEntry.
    /// Also to allow the current Entry to be renamed during read/extract
    /// </summary>
    /// <param name="archive"></param>
    /// <param name="entry"></param>
    /// <param name="message"></param>
    public delegate void ProgressMessageHandler(TarArchive archive, TarEntry entry, string message);

    #endregion
}

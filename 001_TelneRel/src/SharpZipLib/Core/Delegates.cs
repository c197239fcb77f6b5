using System;

namespace TelneRel.SharpZipLib.Core
{
    #region Delegates

    /// <summary>
    /// Delegate invoked during <see cref="FileSystemScanner">file system scanning</see>
    /// to provide information about the current file.
    /// </summary>
    public delegate void ProcessFileHandler(object sender, ScanEventArgs e);

    /// <summary>
    /// Delegate invoked when a file has been completely processed during
    /// <see cref="FileSystemScanner">file system scanning</see>
    /// </summary>
    public delegate void CompletedFileHandler(object sender, ScanEventArgs e);

    /// <summary>
    /// Delegate invoked during <see cref="FileSystemScanner">file system scanning</see>
    /// to provide information about a directory.
    /// </summary>
    public delegate void ProcessDirectoryHandler(object sender, DirectoryEventArgs e);

    /// <summary>
    /// Delegate invoked when a directory failure is detected.
    /// </summary>
    public delegate void DirectoryFailureHandler(object sender, ScanFailureEventArgs e);

    /// <summary>
    /// Delegate invoked when a file failure is detected.
    /// </summary>
    public delegate void FileFailureHandler(object sender, ScanFailureEventArgs e);

    /// <summary>
    /// Delegate invoked to report the progress of an operation.
    /// </summary>
    public delegate void ProgressHandler(object sender, ProgressEventArgs e);

    #endregion
}

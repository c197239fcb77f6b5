/*
 * Declares the events a version checker raises: one for each file download, described by
 * FileDownloadingEventArgs, and one when the check finishes.
 */
namespace TelneRel.FTPVersionChecker
{
    /// <summary>
    /// Reports the setup file name, the version file name and the final outcome.
    /// </summary>
    public delegate void CheckVersionCompletedEventHandler(IVersionChecker sender,
                                        string sSetupFile,
                                        string sVersionFile,
                                        ENUM_CheckResult result);

    public delegate void FileDownloadingEventHandler(IVersionChecker sender, FileDownloadingEventArgs e);

    public interface IVersionChecker
    {
        event FileDownloadingEventHandler FileDownloading;
        event CheckVersionCompletedEventHandler CheckVersionCompleted;
    }
}

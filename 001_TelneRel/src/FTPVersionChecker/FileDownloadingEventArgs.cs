using TelneRel.FTPVersionChecker;
using System;

namespace TelneRel.FTPVersionChecker
{
    /// <summary>
    /// Event argument for the file version checker
    /// </summary>
    public class FileDownloadingEventArgs : EventArgs
    {
        /// <summary>
        /// Version informations available on the server.
        /// </summary>
        public VersionInfo VersionInfo { get; set; }
        /// <summary>
        /// If true, the downloading will be cancelled
        /// </summary>
        public bool Cancel { get; set; }

        /// <summary>
        /// Creates a new event argument for the file version checker
        /// </summary>
        public FileDownloadingEventArgs(VersionInfo info)
        {
            this.VersionInfo = info;
            // Downloading goes ahead unless a handler sets Cancel to true.
            this.Cancel = false;
        }
    }
}

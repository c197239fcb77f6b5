/*
 * Checks an HTTP or HTTPS location for a newer release and downloads its setup file. It follows
 * the same steps as the FTP checker: validate settings, fetch the version file into TempFolder,
 * parse it with VersionInfo, move it to LocalFolder, compare versions, let FileDownloading
 * subscribers veto, then fetch the setup file through TempFolder into LocalFolder. Remote
 * addresses join HostName, RemoteFolder and a file name into an absolute Uri, and a HEAD request
 * probes existence. Overloads without a date pass DateTime.MinValue, which turns off the date
 * tie-break in IsNewerVersion. Asynchronous runs post CheckVersionCompleted back to the starting
 * context.
 */
using System;
using System.IO;
using System.ComponentModel;

using TelneRel.FTP;

namespace TelneRel.FTPVersionChecker
{
    /// <summary>
    /// No credentials are used, and HostName must include its scheme because it starts every
    /// absolute Uri the check builds.
    /// </summary>
    public class HttpVersionChecker : IVersionChecker, IDisposable
    {
        /// <summary>
        /// Written by each failure path and by the async callback; no step clears it when a new
        /// check starts.
        /// </summary>
        private Exception _LastException;
        public Exception LastException
        {
            get { return _LastException; }
        }
        /// <summary>
        /// Returns an empty string rather than null when no error has been recorded.
        /// </summary>
        public string LastExceptionMessage
        {
            get
            {
                if (_LastException == null)
                    return "";
                else
                    return _LastException.Message;
            }
        }

        /// <summary>
        /// Raised on the checking thread after a newer version is found and before the setup
        /// download; a handler that sets Cancel ends the check with CancelByUser.
        /// </summary>
        public event FileDownloadingEventHandler FileDownloading;
        /// <summary>
        /// Raised only for checks started through CheckVersionAsynch, on the context captured when
        /// the check started.
        /// </summary>
        public event CheckVersionCompletedEventHandler CheckVersionCompleted;

        protected virtual void OnCheckVersionCompleted(IVersionChecker sender, string sSetupFile, string sVersionFile, ENUM_CheckResult result)
        {
            if (CheckVersionCompleted != null)
                CheckVersionCompleted(this, sSetupFile, sVersionFile, result);
        }
        protected virtual void OnFileDownloading(IVersionChecker sender, FileDownloadingEventArgs e)
        {
            if (FileDownloading != null)
                FileDownloading(this, e);
        }

        //
        // Connection properties
        //
        public DateTime LastDateTime { get; set; }
        public string HostName { get; set; }
        public string RemoteFolder { get; set; }
        public string ApplicationFolder { get; set; }
        public string FileVersionName { get; set; }
        public string TempFolder { get; set; }
        public string LocalFolder { get; set; }
        /// <summary>
        /// Set during a check and passed to CheckVersionCompleted; LocalSetupFile changes only
        /// after the remote setup name passes the folder check.
        /// </summary>
        private string LocalSetupFile { get; set; }
        private string LocalVersionFile { get; set; }
        //
        // Client http
        //
        private System.Net.WebClient client = null;
        //
        // Variabili di stato
        //
        private readonly object _sync = new object();
        /// <summary>
        /// Set and cleared under _sync; true only while an asynchronous check runs, not during a
        /// direct CheckVersion call.
        /// </summary>
        private bool _CheckIsRunning = false;
        /// <summary>
        /// Raised by Cancel and polled by CheckVersion between steps; CheckVersion clears it when
        /// it starts.
        /// </summary>
        private bool _CancelPending = false;

        /// <summary>
        /// Chains to the other constructor with an empty application folder, so RemoteFolder
        /// becomes just /public/ and the default host is set.
        /// </summary>
        public HttpVersionChecker()
            : this(string.Empty)
        {
        }
        public HttpVersionChecker(string sApplicationFolder)
        {
            this.ApplicationFolder = sApplicationFolder;
            this.HostName = "https://www.updates.example";
            this.RemoteFolder = @"/public/" + sApplicationFolder;
        }
           

        //
        // public property
        //
        public bool IsBusy
        {
            get { return _CheckIsRunning; }
        }
        public bool CancelPending
        {
            get { return _CancelPending; }
        }

        //
        // Asynchronous version control
        //
        private delegate ENUM_CheckResult CheckVersionDelegate(string curVersion, DateTime dtVersion);
        /// <summary>
        /// Same as the dated overload but passes DateTime.MinValue, so an equal version number
        /// never counts as newer.
        /// </summary>
        public bool CheckVersionAsynch(string curVersion)
        {
            CheckVersionDelegate worker = CheckVersion;
            AsyncCallback completedCallback = CheckVersionCompletedCallback;

            // The test and the flag update share the lock, so a second caller gets false instead
            // of starting a parallel check; the callback takes the same lock before clearing the
            // flag.
            lock (_sync)
            {
                if (_CheckIsRunning)
                {
                    return false;
                }
                // Captures the caller's synchronization context so the completion event can be
                // posted back to it.
                AsyncOperation async = AsyncOperationManager.CreateOperation(null);

                worker.BeginInvoke(curVersion, DateTime.MinValue, completedCallback, async);
                _CheckIsRunning = true;
            }
            return true;
        }
        /// <summary>
        /// Returns false without starting when a check is already running, and true once
        /// CheckVersion has been queued on a thread-pool thread.
        /// </summary>
        public bool CheckVersionAsynch(string curVersion, DateTime dtVersion)
        {
            CheckVersionDelegate worker = CheckVersion;
            AsyncCallback completedCallback = CheckVersionCompletedCallback;

            lock (_sync)
            {
                if (_CheckIsRunning)
                {
                    return false;
                }
                AsyncOperation async = AsyncOperationManager.CreateOperation(null);

                worker.BeginInvoke(curVersion, dtVersion, completedCallback, async);
                _CheckIsRunning = true;
            }
            return true;
        }
        private void CheckVersionCompletedCallback(IAsyncResult ar)
        {
            // Recovers the delegate from the async result so EndInvoke can return the result or
            // rethrow the worker's exception.
            CheckVersionDelegate worker = (CheckVersionDelegate)((System.Runtime.Remoting.Messaging.AsyncResult)ar).AsyncDelegate;
            AsyncOperation async = (AsyncOperation)ar.AsyncState;

            // A check that throws, such as on a version that is not a number, ends as Failed.
            ENUM_CheckResult result;
            try
            {
                result = worker.EndInvoke(ar);
            }
            catch (Exception ex)
            {
                _LastException = ex;
                result = ENUM_CheckResult.Failed;
            }

            lock (_sync)
            {
                // Cleared before posting, so a completion handler can start a new check at once.
                _CheckIsRunning = false;
            }

            AsyncCompletedEventArgs completedArgs = new AsyncCompletedEventArgs(null, false, null);
            // PostOperationCompleted runs the lambda on the captured context and ends the
            // operation; the file properties are read when it runs.
            async.PostOperationCompleted(e => OnCheckVersionCompleted(this, LocalSetupFile, LocalVersionFile, result), completedArgs);
        }

        //
        // Common version check
        //
        public ENUM_CheckResult CheckVersion(string curVersion)
        {
            // Passing MinValue turns off the date comparison in IsNewerVersion.
            return CheckVersion(curVersion, DateTime.MinValue);
        }
        public ENUM_CheckResult CheckVersion(string curVersion, DateTime dtVersion)
        {
            // Cleared first so a Cancel from an earlier check does not stop this one.
            _CancelPending = false;

            if (!CheckParms())
            {
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }

            bool bExistRemote = false;
            bool bIsNewer = false;

            // On failure ConnectToHttp leaves client null and stores the exception.
            ConnectToHttp();
            if (client == null)
            {
                return ENUM_CheckResult.Failed;
            }

            Uri UriRemoteVersionFile;
            if(!Uri.TryCreate(Path.Combine(HostName + RemoteFolder, FileVersionName),UriKind.Absolute,out UriRemoteVersionFile))
            {
                _LastException = new FileNotFoundException("Remote version file does not create. Filename: " + FileVersionName);
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }

            //
            // Check if remote file exists
            //
            try
            {
                // CheckFileExists turns every request failure, including a 404 or an unreachable
                // server, into false, so these cases are reported as a missing file.
                bExistRemote = CheckFileExists(UriRemoteVersionFile);
            }
            catch (Exception ex)
            {
                _LastException = ex;
                return ENUM_CheckResult.Failed;
            }
            if (!bExistRemote)
            {
                _LastException = new FileNotFoundException("Remote version file does not exist. Filename: " +  UriRemoteVersionFile.AbsolutePath);
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }

            string TempVersionFile = string.Empty;
            //
            // Download remote version file
            //
            try
            {
                // Any stale temp copy is removed first; resetting the attributes lets a read-only
                // copy be deleted.
                TempVersionFile = Path.Combine(TempFolder, FileVersionName);
                LocalVersionFile = Path.Combine(LocalFolder, FileVersionName);
                if (File.Exists(TempVersionFile))
                {
                    File.SetAttributes(TempVersionFile, FileAttributes.Normal);
                    File.Delete(TempVersionFile);
                }
                // DownloadFile blocks this thread until the file is written or the request throws.
                client.DownloadFile(UriRemoteVersionFile, TempVersionFile);
            }
            catch (Exception ex)
            {
                _LastException = new Exception("Error downloading version file (" + UriRemoteVersionFile.AbsolutePath + "). Exception: " + ex.Message);
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }
            //
            // Check version file downloaded
            //
            if (!File.Exists(TempVersionFile))
            {
                _LastException = new FileNotFoundException("Local version file does not exist. Filename: " + TempVersionFile);
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }
            //
            // Read version informations
            //
            VersionInfo remoteInfo = new VersionInfo();
            // Parsing happens in TempFolder, so a version file that fails to parse never replaces
            // the copy in LocalFolder.
            if (remoteInfo.FromFile(TempVersionFile) != ENUM_CheckResult.Ok)
            {
                _LastException = remoteInfo.LastException;
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }
            try
            {
                // An existing local copy is deleted first because File.Move fails when the
                // destination exists.
                if (File.Exists(LocalVersionFile))
                {
                    File.SetAttributes(LocalVersionFile, FileAttributes.Normal);
                    File.Delete(LocalVersionFile);
                }
                File.Move(TempVersionFile, LocalVersionFile);
            }
            catch (Exception ex)
            {
                _LastException = new Exception("Error moving temp version file file to \"" + LocalVersionFile + "\"). Exception: " + ex.Message);
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }

            //
            // Check for newer version
            //
            bIsNewer = IsNewerVersion(curVersion, remoteInfo.Version, dtVersion, remoteInfo.DateTime);
            // None means the remote version is not newer; the version file in LocalFolder has
            // already been refreshed by now.
            if (!bIsNewer)
            {
                return ENUM_CheckResult.None;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }

            // The args carry the parsed remote info, so a handler can inspect it before deciding
            // to cancel.
            FileDownloadingEventArgs e = new FileDownloadingEventArgs(remoteInfo);
            //
            // Version check find a new version
            //
            OnFileDownloading(this, e);
            if (e.Cancel)
            {
                return ENUM_CheckResult.CancelByUser;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }

            string sTempFolder = Path.Combine(TempFolder, remoteInfo.Version);
            // The setup name comes from the remote file, so both target paths must stay inside
            // their folders; a name such as ..\x.exe or a rooted path is rejected before anything
            // is written.
            string TempSetupFile = Path.Combine(TempFolder, remoteInfo.SetupFile);
            string sLocalSetupFile = Path.Combine(LocalFolder, remoteInfo.SetupFile);
            if (!IsInsideFolder(TempFolder, TempSetupFile) || !IsInsideFolder(LocalFolder, sLocalSetupFile))
            {
                _LastException = new Exception("Setup file name not valid: " + remoteInfo.SetupFile);
                return ENUM_CheckResult.Failed;
            }
            // Assigned only after the folder check, so the completion event never reports a
            // rejected path.
            LocalSetupFile = sLocalSetupFile;

            //
            // Download remote version file
            //
            if (!Uri.TryCreate(Path.Combine(HostName + RemoteFolder, remoteInfo.SetupFile), UriKind.Absolute, out UriRemoteVersionFile))
            {
                // Reached when the setup name cannot form an absolute URI; from here on
                // UriRemoteVersionFile holds the setup file's address.
                _LastException = new FileNotFoundException("Remote version file does not create. Filename: " + remoteInfo.SetupFile);
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }

            //
            // Check if remote file exists
            //
            try
            {
                // The same HEAD probe as for the version file, now against the setup file's
                // address.
                bExistRemote = CheckFileExists(UriRemoteVersionFile);
            }
            catch (Exception ex)
            {
                _LastException = ex;
                return ENUM_CheckResult.Failed;
            }
            if (!bExistRemote)
            {
                _LastException = new FileNotFoundException("Setup file does not exist. Filename: " + UriRemoteVersionFile.AbsolutePath);
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }

            //
            // download the newer version
            //
            try
            {
                // The setup file goes to TempFolder first and moves into LocalFolder only after
                // the download returns.
                client.DownloadFile(UriRemoteVersionFile, TempSetupFile);
            }
            catch (Exception ex)
            {
                _LastException = new Exception("Error downloading setup file (" + UriRemoteVersionFile.AbsolutePath + "). Exception: " + ex.Message);
                return ENUM_CheckResult.Failed;
            }
            if (_CancelPending)
            {
                return ENUM_CheckResult.CancelByUser;
            }
            //
            // Move setup file
            //
            try
            {
                // Same delete-then-move as for the version file.
                if (File.Exists(LocalSetupFile))
                {
                    File.SetAttributes(LocalSetupFile, FileAttributes.Normal);
                    File.Delete(LocalSetupFile);
                }
                File.Move(TempSetupFile, LocalSetupFile);
            }
            catch (Exception ex)
            {
                _LastException = new Exception("Error moving temp setup file to \"" + LocalSetupFile + "\"). Exception: " + ex.Message);
                return ENUM_CheckResult.Failed;
            }

            //
            // download complete
            //
            if (client != null) client = null;
            // Downloaded is returned only once the setup file sits in LocalFolder.
            return ENUM_CheckResult.Downloaded;
        }
        /// <summary>
        /// Acts only while an asynchronous check runs: it raises the flag CheckVersion polls and
        /// calls CancelAsync on the WebClient. The check then ends with CancelByUser at its next
        /// poll, or with Failed if a client call throws first.
        /// </summary>
        public void Cancel()
        {
            if (!_CheckIsRunning)
                return;

            _CancelPending = true;

            if (client != null)
                client.CancelAsync();
        }
        //
        // Check if version is newer
        //
        private bool IsNewerVersion(string sCurrentVersion,string sRemoteVersion, DateTime dtCurrentDate , DateTime dtRemoteDate)
        {
            // Compares the first three dot-separated parts as integers, left to right, then falls
            // back to the dates. For current 2.0.5 and remote 1.9.9, part 0 gives 1 < 2, so the
            // result is false at once. A part that is missing or not a number throws, and a direct
            // CheckVersion caller receives that exception.
            string[] vCurrentVer = sCurrentVersion.Split(new char[] { '.' });
            string[] vRemoteVer = sRemoteVersion.Split(new char[] { '.' });

            int curIntVer = Convert.ToInt32(vCurrentVer[0]);
            int newIntVer = Convert.ToInt32(vRemoteVer[0]);

            if (newIntVer > curIntVer)
            {
                return true;
            }
            else if (newIntVer < curIntVer)
            {
                return false;
            }
            else
            {
                curIntVer = Convert.ToInt32(vCurrentVer[1]);
                newIntVer = Convert.ToInt32(vRemoteVer[1]);
                if (newIntVer > curIntVer)
                {
                    return true;
                }
                else if (newIntVer < curIntVer)
                {
                    return false;
                }
                else
                {
                    curIntVer = Convert.ToInt32(vCurrentVer[2]);
                    newIntVer = Convert.ToInt32(vRemoteVer[2]);
                    if (newIntVer > curIntVer)
                    {
                        return true;
                    }
                    else if (newIntVer < curIntVer)
                    {
                        return false;
                    }
                    else
                    {
                        // The date decides only when the caller supplied one. With dtCurrentDate
                        // at MinValue, as from the undated overloads, equal numbers return false;
                        // otherwise only a strictly later remote date returns true.
                        if (dtCurrentDate > DateTime.MinValue && dtRemoteDate > dtCurrentDate)
                            return true;
                        return false;
                    }
                }
            }
        }
        //
        // Check if endfile in Http exists
        //
        private bool CheckFileExists(Uri sRemoteFile)
        {
            // Sends a HEAD request so existence is tested without downloading the body; a null Uri
            // returns false without any request.
            bool res = false;
            if (sRemoteFile == null) return res;

            System.Net.HttpWebResponse response = null;
            try
            {
                System.Net.HttpWebRequest request = (System.Net.HttpWebRequest)System.Net.WebRequest.Create(sRemoteFile);
                request.Method = "HEAD";
                // GetResponse throws for error statuses such as 404, which lands in the catch;
                // reaching the next line means the server answered with success.
                response = (System.Net.HttpWebResponse)request.GetResponse();
                res = true;
                request = null;
            }
            catch
            {
                res = false;
                /* A WebException will be thrown if the file does not exist */
            }
            finally
            {
                // The response is closed on every path so its connection is released.
                if (response != null)
                {
                    response.Close();
                }
            }

            return res;
        }

        //
        // Check if file path stays inside folder
        //
        private static bool IsInsideFolder(string sFolder, string sFile)
        {
            try
            {
                // The appended separator stops a sibling such as C:\tmp2\a from matching folder
                // C:\tmp; case is ignored.
                string folder = Path.GetFullPath(sFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;
                string file = Path.GetFullPath(sFile);
                return file.StartsWith(folder, StringComparison.OrdinalIgnoreCase);
            }
            catch
            {
                // Any GetFullPath failure, such as invalid path characters, counts as outside the
                // folder.
                return false;
            }
        }

        //
        // Connect to http
        //
        private void ConnectToHttp()
        {
            try
            {
                // Any constructor exception is stored in LastException and leaves client null,
                // which CheckVersion reports as Failed.
                client = new System.Net.WebClient();
            }
            catch (System.Exception ex)
            {
                client = null;
                _LastException = ex;
            }
        }
        //
        // Check client parametri
        //
        private bool CheckParms()
        {
            // Checks the settings in a fixed order and reports only the first null or empty one;
            // no credentials are required.
            if (string.IsNullOrEmpty(HostName))
            {
                _LastException = new ParmsNotValidException("HostName",HostName);
                return false;
            }
            if (string.IsNullOrEmpty(RemoteFolder))
            {
                _LastException = new ParmsNotValidException("RemoteFolder", RemoteFolder);
                return false;
            }
            if (string.IsNullOrEmpty(FileVersionName))
            {
                _LastException = new ParmsNotValidException("FileVersionName", FileVersionName);
                return false;
            }
            if (string.IsNullOrEmpty(TempFolder))
            {
                _LastException = new ParmsNotValidException("TempFolder", TempFolder);
                return false;
            }
            if (string.IsNullOrEmpty(LocalFolder))
            {
                _LastException = new ParmsNotValidException("LocalFolder", LocalFolder);
                return false;
            }

            return true;
        }
        #region IDisposable
        /// <summary>
        /// Releases nothing.
        /// </summary>
        public void Dispose()
        {
        }
        #endregion
    }
}

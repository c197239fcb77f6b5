using TelneRel;
using TelneRel.Functions.SystemInfo;
using TelneRel.Logger;
using DJProLibrary;
using SocialHubLibrary;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Threading;

/// <summary>
/// Name space for the plugin.
/// </summary>
namespace SHWatchFolder
{
    /// <summary>
    /// Generic class to define a watch folder source.
    /// </summary>
    [Serializable]
    public class WatchFolder : AbstractSource
    {
        //Lists.
        private List<FileInfo> filesPath;

        /// <summary>
        /// Name of the source.
        /// </summary>
        public override string Name { get; set; }

        /// <summary>
        /// Color of the source.
        /// </summary>
        public override Color Color
        {
            get { return _color; }
            set { _color = value; }
        }

        /// <summary>
        /// Avatar of the source.
        /// </summary>
        public override Image Avatar
        {
            get { return _avatar; }
            set { _avatar = value; }
        }

        /// <summary>
        /// Tcp command of the source.
        /// </summary>
        public override string TcpCommand { get; set; }

        /// <summary>
        /// The watched folder path.
        /// </summary>
        public string FolderPath
        {
            get { return _folderPath; }
            set
            {
                // The comparison ignores case, so changing only the casing of the path keeps the
                // processed list; any other change clears it through Reset, and every matching
                // file already in the folder is sent again on the next check.
                if (String.Compare(value, _folderPath, true) == 0) return;
                _folderPath = value;
                Reset();
            }
        }

        /// <summary>
        /// The search option used in the watched folder.
        /// </summary>
        public SearchOption FolderPathSearchOption
        {
            get { return _folderPathSearchOption; }
            set
            {
                if (_folderPathSearchOption == value) return;
                _folderPathSearchOption = value;
                Reset();
            }
        }

        /// <summary>
        /// The search pattern used in the watched folder.
        /// </summary>
        public string FolderPathSearchPattern
        {
            get { return _folderPathSearchPattern; }
            set
            {
                if (String.Compare(value, _folderPathSearchPattern, true) == 0) return;
                _folderPathSearchPattern = value;
                Reset();
            }
        }

        /// <summary>
        /// The check interval in seconds.
        /// </summary>
        public int Interval
        {
            get { return _interval; }
            set { _interval = value; }
        }

        /// <summary>
        /// Standard constructor, initializes data.
        /// </summary>
        public WatchFolder()
            : base()
        {
            _avatar = Properties.Resources.folder;
            // The default name is looked up by the fixed key "WatchFolder".
            Name = PluginSingleton.GetDefaultName(GetKey());
            this.TcpCommand = "WATCHFOLDER";

            //Lists.
            this.filesPath = new List<FileInfo>();

            //Timer.
            _interval = 1;

            _folderPathSearchOption = SearchOption.TopDirectoryOnly;
            _folderPath = PluginSingleton.Instance.DownloadPath;
            _folderPathSearchPattern = "*.txt";
        }

        /// <summary>
        /// Destructor.
        /// </summary>
        ~WatchFolder()
        {
            //Stop timer.
            this.IsRunning = false;
            StopTimer();

            if (_avatar != null) _avatar.Dispose();
            _avatar = null;

            if (this.filesPath != null) this.filesPath.Clear();
            if (callback != null) callback = null;
            this.filesPath = null;
        }

        /// <summary>
        /// Resets data for a retrieval.
        /// </summary>
        public override void Reset()
        {
            // Forgetting the processed files makes the next check report every matching file as
            // new.
            this.filesPath = new List<FileInfo>();
        }

        /// <summary>
        /// Returns a default key for this source.
        /// </summary>
        /// <returns>Default key.</returns>
        public override string GetKey()
        {
            return "WatchFolder";
        }

        /// <summary>
        /// Triggered when the extension is starting.
        /// </summary>
        /// <returns>True if succeed.</returns>
        public override bool Start()
        {
            // Starting only marks the source as running; folder checks happen when the host calls
            // Timer.
            return StartTimer();
        }

        /// <summary>
        /// Triggered when the extension is stopping.
        /// </summary>
        /// <returns>True if succeed.</returns>
        public override bool Stop()
        {
            return StopTimer();
        }

        /// <summary>
        /// Triggered at each X seconds to retrieve messages.
        /// </summary>
        /// <param name="bForceTimer">Forces the timer if necessary.</param>
        public override void Timer(Boolean bForceTimer)
        {
            // dLastDatetime holds an OLE Automation date in days, so the interval in seconds is
            // divided by 86400; with 1 second, about 0.0000116 days must pass. Forcing sets it to
            // 0 so that test always passes.
            if (bForceTimer == true) dLastDatetime = 0;
            if (this.IsRunning == false) return;

            //If the time lapse is not elapsed yet... gets out.
            if (DateTime.UtcNow.ToOADate() - dLastDatetime < (((Double)_interval) / 86400.0)) return;

            //Updates last datetime anyway.
            dLastDatetime = DateTime.UtcNow.ToOADate();

            // The interval stamp is updated before this guard, so a tick that finds a check still
            // running still starts a new wait of one full interval.
            if (bIsRunning == true) return;
            bIsRunning = true;
            try
            {
                //Launches.
                if (callback == null) callback = new WatchFolderCallback(WatchFolderAsyncResult);
                // Both flags are set before the check is queued, because a quick check can end,
                // and clear them, before GetFilesAsync returns. If the check cannot be queued, the
                // flags drop back to false and the next tick retries.
                this.IsDownloading = true;
                if (!GetFilesAsync(new TimeSpan(0, 1, 0), callback))
                {
                    bIsRunning = false;
                    this.IsDownloading = false;
                }
            }
            catch
            {
                // Clears the busy flag when launching throws, so later ticks are not blocked.
                bIsRunning = false;
            }
        }

        /// <summary>
        /// Transforms the instance into a display readable string.
        /// </summary>
        /// <returns>A display readable string.</returns>
        public override string ToDisplay()
        {
            var sb = new StringBuilder(GetKey());
            sb.Append(" - ").Append(Name);
            // The folder is appended only when set, as in "WatchFolder - Name - C:\in".
            if (!String.IsNullOrEmpty(_folderPath)) sb.Append(" - ").Append(_folderPath);
            return sb.ToString();
        }

        /// <summary>
        /// Matches a given url against an inner algorithm to determine if the url is a Watch Folder url. 
        /// </summary>
        /// <param name="url">Url to match.</param>
        /// <returns>Returns a match score from 0 to 100</returns>
        public override int Match(string url)
        {
            // Always scores 0, so no url is ever treated as a watch folder url.
            return 0;
        }

        /// <summary>
        /// Gets the string url representation of the content.
        /// </summary>
        /// <param name="avatar">Sender avatar.</param>
        /// <param name="sender">Sender name.</param>
        /// <param name="message">Message content.</param>
        /// <param name="attachment">Attached file, can be null.</param>
        /// <param name="extension">Attachment extension.</param>
        /// <param name="datetime">Datetime of the message.</param>
        /// <param name="useragent">The user agent if needed, can be null.</param>
        /// <returns>An IMessage instance.</returns>
        public override IMessage CreateRemoteMessage(string avatar, string sender, string message, string attachment, string extension, string datetime, string useragent)
        {
            return null;
        }

        //Timer.
        private Boolean bIsRunning = false;
        private Double dLastDatetime = 0.0;
        private WatchFolderCallback callback = null;

        //Properties.
        private Color _color = Color.Transparent;
        private Image _avatar = null;
        private string _folderPath = PluginSingleton.Instance.DownloadPath;
        private SearchOption _folderPathSearchOption = SearchOption.TopDirectoryOnly;
        private string _folderPathSearchPattern = "*.txt";
        /// <summary>
        /// Seconds between checks; the default checks once per second.
        /// </summary>
        private int _interval = 1;
        private IAsyncResult method = null;

        //Start / Stop.
        /// <summary>
        /// Starts the timer.
        /// </summary>
        private Boolean StartTimer()
        {
            //Starts the refresh timer.
            this.IsRunning = true;
            base.LaunchStarted();
            return true;
        }

        /// <summary>
        /// Stops the timer.
        /// </summary>
        private Boolean StopTimer()
        {
            //Stops the refresh timer.
            this.IsRunning = false;
            base.LaunchStopped();
            return true;
        }

        #region The logic

        /// <summary>
        /// Retrieves the files following the values of the Folder Path and Search Option.
        /// </summary>
        /// <returns>A list of found files.</returns>
        private List<FileInfo> GetFiles()
        {
            return CheckWatchFolder();
        }

        /// <summary>
        /// Delegate to wait until files are checked in a non-blocking way.
        /// </summary>
        /// <param name="timeout">The timeout before the call is automatically aborted.</param>
        /// <param name="callback">The callback function.</param>
        private Boolean GetFilesAsync(TimeSpan timeout, WatchFolderCallback callback)
        {
            // True only means the check was queued; its result or failure arrives later through
            // the callback.
            return ExecuteAsyncMethod(timeout, CheckWatchFolder, callback) != null;
        }

        /// <summary>
        /// Delegate to wait until request is performed in a non-blocking way.
        /// </summary>
        /// <param name="timeout">The timeout value.</param>
        /// <param name="methodToCall">Method to call.</param>
        /// <param name="cback">The callback function.</param>
        private IAsyncResult ExecuteAsyncMethod(TimeSpan timeout, Func<List<FileInfo>> methodToCall, WatchFolderCallback cback)
        {
            // The check runs on a thread pool thread, and its completion lambda runs there too, so
            // messages and statuses are raised off the UI thread.
            return methodToCall.BeginInvoke(result => CheckWatchFolderAsync(result, timeout, methodToCall, cback), null);
        }

        //Callback under thread.
        private void CheckWatchFolderAsync(Object result, TimeSpan timeout, Func<List<FileInfo>> methodToCall, WatchFolderCallback cback)
        {
            try
            {
                var ar = result as IAsyncResult;
                // The completion callback runs only after the check has finished, so this wait
                // returns at once and the timeout never cuts the check short; EndInvoke then
                // returns its list or rethrows its exception into the catch below.
                ar.AsyncWaitHandle.WaitOne(timeout);
                var fToAdd = methodToCall.EndInvoke(ar);
                if (cback != null) cback(fToAdd, null);
                fToAdd = null;
                ar = null;
            }
            catch (Exception ex)
            {
                if (cback != null) cback(null, ex);
            }
        }

        /// <summary>
        /// Callback, returns the result of the request.
        /// </summary>
        /// <param name="fToAdd">The result.</param>
        /// <param name="ex">The exception, if any.</param>
        private void WatchFolderAsyncResult(List<FileInfo> fToAdd, Exception ex)
        {
            try
            {
                //Update status for user information.
                if (ex != null || fToAdd == null)
                {
                    // A null list also comes from an empty path, a missing folder or a failed
                    // listing, so a missing folder reports this error once per interval. A failure
                    // inside CheckWatchFolder has already raised its own status.
                    var exMessage = String.Empty;
                    if (ex != null) exMessage = ex.Message;
                    base.LaunchPluginStatusChanged(new Status(
                        String.Format(Translator.Instance.T("{0} watch folder request error. Exception: {1}."), this.Name, exMessage),
                        "WATCHFOLDER CHECKING FAILED",
                        DateTime.Now,
                        ENUM_LogType.ERROR));
                }
                else
                {
                    //Sends messages for the received elements...
                    SendMessage(fToAdd);
                }
            }
            catch
            {
            }
            finally
            {
                // This is the only place the busy flag is cleared after a launched check, so it
                // must run even when SendMessage throws, or Timer would never start another check.
                bIsRunning = false;
            }
        }

        /// <summary>
        /// Checks the watched folder for files not processed yet.
        /// </summary>
        /// <returns>The content or null if error.</returns>
        private List<FileInfo> CheckWatchFolder()
        {
            // A null return signals an error to the callback; an empty list means no new files.
            List<FileInfo> rtn = null;
            try
            {
                //Checks.
                if (this.filesPath == null) return rtn;
                // filesPath is null only after the finalizer has run.
                if (String.IsNullOrEmpty(this.FolderPath)) return rtn;

                //Checks if directory exists!
                if (Directory.Exists(this.FolderPath) == false) return rtn;

                //Gets all filtered files.
                var di = new DirectoryInfo(this.FolderPath);
                var files = FileFunctions.GetFilesMultipleExtensions(di, this.FolderPathSearchPattern, this.FolderPathSearchOption);
                di = null;
                // A null listing is returned as null and reported as an error.
                if (files == null) return rtn;

                //Checks if they exist in the already found elements.
                rtn = new List<FileInfo>();
                for (Int32 i = 0; i < files.Length; i++)
                {
                    var f = files[i];
                    if (f == null) continue;
                    if (String.IsNullOrEmpty(f.FullName)) continue;
                    FileInfo found = null;
                    foreach (var f1 in this.filesPath)
                    {
                        if (f1 == null) continue;
                        if (String.IsNullOrEmpty(f1.FullName)) continue;
                        // Paths are compared ordinally and case-sensitively, so the same path with
                        // different casing counts as a new file.
                        if (String.Compare(f1.FullName, f.FullName) != 0) continue;
                        found = f1;
                        break;
                    }
                    // Only the full path decides novelty; a processed file that is later rewritten
                    // in place is not sent again.
                    if (found == null) rtn.Add(f);
                }
                files = null;
            }
            catch(Exception ex)
            {
                base.LaunchPluginStatusChanged(new Status(ex.Message, "WATCH FOLDER CHECKING FAILED", DateTime.Now, ENUM_LogType.ERROR));
            }
            finally
            {
            }

            //Returns list of not already added files.
            return rtn;
        }

        /// <summary>
        /// Sends the file messages to the processing engine.
        /// </summary>
        /// <param name="fToAdd">The list of files to process.</param>
        private void SendMessage(List<FileInfo> fToAdd)
        {
            // Ends the downloading state set by Timer, even for a null list.
            this.IsDownloading = false;
            if (fToAdd == null) return;
            // Recreated in case the list was cleared to null, so AddRange below has a target.
            if (this.filesPath == null) this.filesPath = new List<FileInfo>();

            //Notify starting process.
            base.LaunchTotalIncomingBegin(fToAdd.Count);
            // If anything in the loop throws, AddRange is skipped and every file in this batch is
            // returned again by the next check, including those already sent.
            try
            {
                // The per-file SendMessage catches its own errors; a file that failed to send, such
                // as one still locked by its writer, is taken out of the batch and read again by
                // the next check.
                for (var i = 0; i < fToAdd.Count; i++)
                {
                    var f = fToAdd[i];
                    if (f == null) continue;
                    if (!SendMessage(f)) fToAdd[i] = null;
                    f = null;
                    //Short wait between files.
                    LibSystem.ShortWaitMsec(1);
                }
                //Add to processed item only when done.
                this.filesPath.AddRange(fToAdd.FindAll(x => x != null));
            }
            catch
            {
            }
            // Raised with the same count as the begin notification, even when the loop stopped
            // early.
            base.LaunchTotalIncomingEnd(fToAdd.Count);
            fToAdd = null;
        }

        /// <summary>
        /// Sends the file message to the processing engine.
        /// </summary>
        /// <param name="f">The file who needs to be processed.</param>
        /// <returns>False when the file could not be read, so that it is tried again.</returns>
        private bool SendMessage(FileInfo f)
        {
            if (f == null) return false;
            if (String.IsNullOrEmpty(f.FullName)) return false;
            try
            {
                // The sender is the bare file name; for "C:\in\hello.txt" it is "hello".
                var wo = Path.GetFileNameWithoutExtension(f.FullName);

                //Checks the file is a media file, if yes process it as such.
                if (AudioFunctions.IsMedia(f.FullName) == true)
                {
                    //Adds a new message: the sender is the file name, the body the file path, the media attached.
                    var m = new Message();
                    m.Sender = wo;
                    // For media the body is the full path, not file content.
                    m.Body = f.FullName;
                    m.Attachment = CreateMedia(f);
                    // The message time is the file's last write time in UTC, not the time the file
                    // was found.
                    m.ReceivedDatetime = f.LastWriteTimeUtc;
                    base.LaunchMessage(m);
                }
                else
                {
                    //Opens the file as a stream.
                    using (var sr = new StreamReader(f.FullName, Encoding.Default))
                    {
                        //Read the body.
                        var body = sr.ReadToEnd();
                        // An empty text file raises no message, yet it is still recorded as
                        // processed and will not be read again if text is added later.
                        if (!String.IsNullOrEmpty(body))
                        {
                            //Adds a new message: the sender is the file name, the body the file content as a string.
                            var m = new Message();
                            m.Sender = wo;
                            m.Body = body;
                            m.ReceivedDatetime = f.LastWriteTimeUtc;
                            base.LaunchMessage(m);
                        }
                        //Close.
                        sr.Close();
                    }
                }
            }
            catch(Exception ex)
            {
                base.LaunchPluginStatusChanged(new Status(this.Name + " - " + ex.Message, "WATCH FOLDER SENDING FAILED", DateTime.Now, ENUM_LogType.ERROR));
                return false;
            }
            return true;
        }

        /// <summary>
        /// Creates a media object from a file.
        /// </summary>
        /// <param name="f">The file used as media.</param>
        /// <returns>The newly created media object.</returns>
        private IMultiMedia CreateMedia(FileInfo f)
        {
            IMultiMedia media = null;
            // A file removed between the listing and sending gives a null attachment, but the
            // message is still launched.
            if (f == null || !f.Exists) return media;

            try
            {
                //Checks if it has a video extension.
                if (DJProLibrary.AudioFunctions.HasVideoByExtension(f.FullName) == true)
                {
                    media = new Video();
                    // The Guid is the current ticks followed by the full path; ticks
                    // 638000000000000000 and "C:\in\a.mp3" give "638000000000000000C:\in\a.mp3".
                    media.Guid = string.Format("{0}" + f.FullName, DateTime.Now.Ticks);
                    media.Extension = f.Extension;
                    media.Source = f.FullName;
                }
                else
                {
                    media = new Audio();
                    media.Guid = string.Format("{0}" + f.FullName, DateTime.Now.Ticks);
                    media.Extension = f.Extension;
                    media.Source = f.FullName;
                }
            }
            catch
            {
                // Any failure gives a message with no attachment rather than no message.
                media = null;
            }
            return media;
        }

        #endregion

        /// <summary>
        /// Callback delegate for the folder check.
        /// </summary>
        /// <param name="files">The found files.</param>
        /// <param name="ex">The exception, if any.</param>
        private delegate void WatchFolderCallback(List<FileInfo> files, Exception ex);

    }
}

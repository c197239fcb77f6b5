/*
 * Base logger that takes entries from the AddLog overloads and filters them by type. It then
 * either writes each entry at once or queues it for a BackgroundWorker or the inherited thread
 * loop, which drain the queue through Dequeue. Each write builds the target path with modFileName
 * and the subclass's GetRealFile, renames an oversized file aside, hands the entry to LogWriter
 * and, at most once a day, asks the subclass to purge old logs. The queue is shared between
 * producers and the draining thread and is locked with Monitor around every enqueue and dequeue.
 * The createStructs overloads read log files back into STRUCT_Log entries, found by day, by file
 * name or from raw lines.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Threading;
using TelneRel.Functions.Date;
using TelneRel.Functions.File;
using TelneRel.Functions.SystemInfo;

namespace TelneRel.Logger {
    /// <summary>
    /// Subclasses supply the file layout (GetRealFile, getFileFromDate), purging and the viewer
    /// forms. The thread loop comes from ThreadManager, and this class overrides its ExecuteDoWork
    /// step.
    /// </summary>
    public abstract class AbstractLogger : ThreadManager, IDisposable {

        #region EVENT

        public delegate void OnFindDatetimeLogHandler(STRUCT_DateRow sdTemp);

        /// <summary>
        /// Raised by createStructs(DateTime) with the row found for a day, even when that row has
        /// no file name.
        /// </summary>
        public event OnFindDatetimeLogHandler OnFindDatetimeLog;

        public delegate void OnFileNameNullEventHandler();

        /// <summary>
        /// Raised by AddLog when FileRootName is null or empty; the entry is then dropped, not
        /// queued.
        /// </summary>
        public event OnFileNameNullEventHandler OnFileNameNull;

        public delegate void OnLogFormClosingEventHandler();

        public event OnLogFormClosingEventHandler OnLogFormClosing;

        public delegate void OnTickEventHandler(DateTime utc);

        /// <summary>
        /// Raised at the start of every ExecuteDoWork call with the current UTC time, before the
        /// queue is checked, so it fires even when nothing is written.
        /// </summary>
        public event OnTickEventHandler OnTick;

        /// <summary>
        /// Forwards a log form closing to OnLogFormClosing subscribers; HierarchicalFileLoggerLE
        /// calls it when a non-modal LogForm closes.
        /// </summary>
        public void sendLogFormClosing() {
            if (this.OnLogFormClosing == null) return;
            this.OnLogFormClosing();
        }

        #endregion

        public int GetQueueCount() {
            if (this.queue == null) return 0;
            return this.queue.Count;
        }

        #region Class field declaration
        /// <summary>
        /// OLE Automation date (in days) of the last cache flush. Because it starts at 0, the first
        /// tick with queued entries flushes at once when caching is on.
        /// </summary>
        private double dLastTimeWriteCache = 0;
        /// <summary>
        /// Shared between producers in AddLog and the draining thread; every Enqueue and Dequeue in
        /// this class runs under Monitor on this instance.
        /// </summary>
        private Queue<STRUCT_Log> queue = new Queue<STRUCT_Log>();
        /// <summary>
        /// Created lazily by AddLog when UseBackgroundWorker is set. It is set back to null if
        /// starting it fails, so the next AddLog creates a new one.
        /// </summary>
        private BackgroundWorker _bwLog = null;
        #endregion

        public const int DefaultEnumType = 19;

        /// <summary>
        /// Type filter passed to STRUCT_Log.CheckType; it is stored already offset by
        /// DefaultEnumType (see EnumToLog).
        /// </summary>
        private int eType = AbstractLogger.DefaultEnumType;
        /// <summary>
        /// Size limit in megabytes before GetFinalfilename renames the file aside; 0 turns the
        /// rename off.
        /// </summary>
        private int _MaxFileSize = 10;

        private int _MaxKeepYears = 99;

        /// <summary>
        /// last datetime for cancellation of old logs
        /// </summary>
        private DateTime lastCheckOldLogs = DateTime.MinValue;

        private string _sCurrentFolder;

        /// <summary>
        /// Check log days. return a list with day with log
        /// </summary>
        /// <param name="lsDt">List of Days to evaluate</param>
        /// <returns></returns>
        public List<DateTime> getLoggedDays(List<DateTime> lsDt) {
            List<DateTime> lsD = new List<DateTime>();
            if (lsDt == null) return lsD;
            foreach (var item in lsDt) {
                // Returns, in input order, the days for which getFileFromDate finds a file; a null
                // list gives an empty result. LibSystem.ShortWaitMsec(1) is called whenever the
                // found count is a multiple of 10, and 0 counts, so it is called before every
                // check until a first day is found.
                if (lsD.Count % 10 == 0)
                    LibSystem.ShortWaitMsec(1);
                if (this.hasLogFile(item))
                    lsD.Add(item);
            }
            return lsD;
        }
        public string Application { get; set; }
        public string RootFolder { get; set; }
        public string FileRootName { get; set; }
        public string FileExtension { get; set; }

        public ILogWriter LogWriter { get; set; }

        public string CurrentFolder {
            get { return this._sCurrentFolder; }
            internal set { this._sCurrentFolder = value; }
        }

        public int EnumToLog {
            get { return this.eType; }
            // The setter adds DefaultEnumType but the getter does not subtract it: setting 3
            // stores 22, and reading it back gives 22.
            set { this.eType = value + AbstractLogger.DefaultEnumType; }
        }
        public int MaxKeepYears {
            get { return this._MaxKeepYears; }
            set {
                // Clamped to 1..99, so 0 becomes 1 and 150 becomes 99. A real change resets
                // lastCheckOldLogs, so the next write runs PurgeOldLogs with the new limit instead
                // of waiting a day.
                if (value < 1) value = 1;
                else if (value > 99) value = 99;
                if (this._MaxKeepYears == value) return;
                this.lastCheckOldLogs = DateTime.MinValue;
                this._MaxKeepYears = value;
            }
        }

        public int MaxFileSize {
            get { return this._MaxFileSize; }
            set {
                this._MaxFileSize = value;
                // Negative values become 0, which disables size-based renaming.
                if (this._MaxFileSize < 0) this._MaxFileSize = 0;
            }
        }

        public bool UseBackgroundWorker { get; set; }
        /// <summary>
        /// if > 0 than wait cache
        /// </summary>
        /// <example>
        /// CacheValueInSeconds=20
        /// log wait 20 seconds before log on file
        /// </example>
        public int CacheValueInSeconds { get; set; }

        /// <summary>
        /// Path for the current date from the subclass, without the size check and rename that
        /// GetFinalfilename applies.
        /// </summary>
        public string CompleteFilename {
            get {
                string sFilename = this.modFileName(this.FileRootName);
                return this.GetRealFile(sFilename);
            }
        }

        public abstract STRUCT_DateRow getFileFromDate(DateTime dtLogDay);
        protected abstract string GetRealFile(string sFileNameFormat);
        protected abstract void PurgeOldLogs(DateTime dtLogDay);
        /// <summary>
        /// WriteImmediatly = true -> write immediatly without cache using NO THREADS!
        /// </summary>

        public bool WriteImmediatly { get; set; }

        public abstract void ShowInfoForm(bool ShowDialog);
        public abstract void ShowInfoForm(string sText, bool ShowDialog);
        public abstract void ShowInfoForm(string sText, System.Drawing.Icon icon, bool ShowDialog);
        public abstract void ShowInfoForm(string sText, System.Drawing.Icon icon, DateTime dStarting, bool ShowDialog);

        /// <summary>
        /// Each line needs at least two tab-separated fields. The first field holds the date and
        /// time as its first two space-separated tokens and, after a '-', the type name; the
        /// remaining fields give application and message. Entries whose date ends up as
        /// DateTime.MinValue are removed at the end.
        /// </summary>
        public List<STRUCT_Log> createStructs(string[] sLogLines) {
            List<STRUCT_Log> lsStructs = new List<STRUCT_Log>();
            if (sLogLines == null)
                return lsStructs;

            STRUCT_Log log = new STRUCT_Log();
            string[] splitted = new string[4];

            string sLog = string.Empty;
            string[] strSplit = new string[2];
            string[] sDateCut = new string[2];

            string[] sCharTab = new string[] { "\t" };
            string[] sDashLog = new string[] { "-" };
            string[] sDashDate = new string[] { " " };

            DateTime dtTimeT = DateTime.MinValue;
            try {
                for (int i = 0; i < sLogLines.Length; i++) {
                    splitted = sLogLines[i].Split(sCharTab,
                                                                StringSplitOptions.None);
                    // Lines without a tab are skipped silently.
                    if (splitted.Length < 2)
                        continue;
                    sDateCut = splitted[0].Split(sDashLog, StringSplitOptions.RemoveEmptyEntries);
                    // With no '-' in the first field no type can be read. A self-generated ERROR
                    // entry carrying that line's date and time is added in place of the line.
                    if (sDateCut.Length < 2) {
                        strSplit = splitted[0].Split(sDashDate, StringSplitOptions.RemoveEmptyEntries);
                        if (strSplit == null || strSplit.Length < 2)
                            continue;

                        DateTime dtError = LibDate.StringToDate((strSplit[0]).Trim() + " " + (strSplit[1]).Trim(), true);
                        log = new STRUCT_Log(dtError, ENUM_LogType.ERROR, "Logger_ItSelf", "Error parsing with carachter " + string.Join(string.Empty, sDashLog));
                        lsStructs.Add(log);
                        continue;
                    }
                    // The type name is the text after the first '-', trimmed; a null or empty
                    // piece becomes an empty string.
                    sLog = controlFileFormat(sDateCut[1]);

                    strSplit = splitted[0].Split(sDashDate, StringSplitOptions.RemoveEmptyEntries);
                    if (strSplit == null || strSplit.Length < 2)
                        continue;

                    DateTime dt = LibDate.StringToDate((strSplit[0]).Trim() + " " + (strSplit[1]).Trim(), true);

                    ENUM_LogType et = getEnumFromString(sLog);
                    // With four fields the second is dropped, so the application comes from the
                    // third and the message from the fourth. Three fields give application and
                    // message directly; two give only a message with an empty application.
                    if (splitted.Length == 4) {
                        splitted[1] = splitted[2];
                        splitted[2] = splitted[3];
                    }
                    if (splitted.Length >= 3) {
                        log = new STRUCT_Log(dt, et, splitted[1], splitted[2]);
                    }
                    else {
                        log = new STRUCT_Log(dt, et, string.Empty, splitted[1]);
                    }

                    lsStructs.Add(log);
                }
                // Runs only if the loop completes; after an exception the entries gathered so far
                // are returned without this removal.
                lsStructs.RemoveAll(item => item.Datetime == DateTime.MinValue);
            } catch (Exception ex) {
                // After an exception the remaining lines are not parsed. One EXCEPTION entry is
                // added, dated from the tokens strSplit still holds from the last line processed.
                if (strSplit != null && strSplit.Length >= 2) {
                    DateTime dt = LibDate.StringToDate((strSplit[0]).Trim() + " " + (strSplit[1]).Trim(), true);
                    log = new STRUCT_Log(dt, ENUM_LogType.EXCEPTION, "Logger_ItSelf", ex.Message);
                    lsStructs.Add(log);
                }
            }
            return lsStructs;
        }

        /// <summary>
        /// A file problem never gives an empty list: a null or empty name, a missing file or a read
        /// failure each yield one self-generated entry stamped with the current time. An empty file
        /// does return an empty list.
        /// </summary>
        public List<STRUCT_Log> createStructs(string sFilename) {
            List<STRUCT_Log> lsStructs = new List<STRUCT_Log>();
            STRUCT_Log log;
            if (string.IsNullOrEmpty(sFilename)) {
                log = new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, "Logger_ItSelf", "The file is null or empty.");
                lsStructs.Add(log);
                return lsStructs;
            }

            string[] sLogLines = null;
            try {
                if (!File.Exists(sFilename)) {
                    log = new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, "Logger_ItSelf", sFilename + " doesn't exist.");
                    lsStructs.Add(log);
                    return lsStructs;
                }
                sLogLines = File.ReadAllLines(sFilename);
            } catch (Exception ex) {
                log = new STRUCT_Log(DateTime.Now, ENUM_LogType.EXCEPTION, "Logger_ItSelf", ex.Message);
                lsStructs.Add(log);
                return lsStructs;
            }

            lsStructs = createStructs(sLogLines);
            return lsStructs;
        }

        /// <summary>
        /// Looks up the day's file through the subclass and parses the whole file, not just that
        /// day's StartRow/RowCount range. If no file is found the result is empty.
        /// </summary>
        public List<STRUCT_Log> createStructs(DateTime dt) {
            List<STRUCT_Log> lsStructs = new List<STRUCT_Log>();
            STRUCT_DateRow sdTemp = this.getFileFromDate(dt);
            if (this.OnFindDatetimeLog != null) this.OnFindDatetimeLog(sdTemp);
            string sFilename = sdTemp.FileName;
            if (string.IsNullOrEmpty(sFilename))
                return lsStructs;

            lsStructs = this.createStructs(sFilename);
            return lsStructs;
        }

        /// <summary>
        /// Drains the queue on the calling thread. Suspend is set for the duration and cleared in
        /// finally even if Dequeue throws, and any exception is swallowed.
        /// </summary>
        public void Flush() {
            this.Suspend = true;
            try {
                Dequeue();
            } catch { } finally {
                this.Suspend = false;
            }
        }

        public void AddLog(string sMessage) {
            AddLog(Application, sMessage);
        }

        public void AddLog(string sApplication, string sMessage) {
            AddLog(ENUM_LogType.NONE, sMessage, sApplication);
        }

        public void AddLog(ENUM_LogType eType, string sMessage) {
            AddLog(eType, sMessage, Application);
        }

        public void AddLog(ENUM_LogType eType, string sMessage, string sApplication) {
            STRUCT_Log sLog = new STRUCT_Log();
            sLog.LogType = eType;
            // An empty application falls back to the Application property, then to "Generic".
            sLog.Application = string.IsNullOrEmpty(sApplication) ?
                (string.IsNullOrEmpty(this.Application) ? "Generic" : this.Application)
                : sApplication;
            sLog.Message = sMessage;
            // Entries are stamped with local time, while OnTick and the cache clock use UTC.
            sLog.Datetime = System.DateTime.Now;

            AddLog(sLog);
        }

        public void AddLog(STRUCT_Log _log) {
            // Entries rejected by the type filter are dropped before the file-name check, so
            // OnFileNameNull fires only for entries that would otherwise be logged.
            if (_log.CheckType(this.eType) == false) return;
            if (queue == null)
                return;
            if (string.IsNullOrEmpty(this.FileRootName)) {
                if (this.OnFileNameNull != null)
                    this.OnFileNameNull();
                return;
            }

            // Immediate mode writes on the caller's thread and never touches the queue, so entries
            // already queued may be written after this one.
            if (this.WriteImmediatly) {
                this.PrepareWriting(_log);
                this.CheckPurgeOldLogs(System.DateTime.Now);
                return;
            }

            // If another thread holds the queue the caller waits for it before adding the entry.
            System.Threading.Monitor.Enter(queue);

            try {
                this.queue.Enqueue(_log);
            } catch {
            } finally {
                System.Threading.Monitor.Exit(queue);
            }

            // The worker is started only when it is not busy. Entries added while it is busy are
            // picked up by its Dequeue loop, which runs until the queue is empty.
            if (this.UseBackgroundWorker) {
                try {
                    if (this._bwLog == null)
                        CreateBackgroundWorker();
                    if (!_bwLog.IsBusy) this._bwLog.RunWorkerAsync();
                } catch {
                    _bwLog = null;
                }
            } else {
                try {
                    // The thread start is tried only when IsActive is false. Start failures are
                    // ignored, leaving the entry in the queue.
                    if (!this.IsActive) this.Start(null);
                } catch {
                }
            }
        }

        /// <summary>
        /// find the file with logging data
        /// </summary>
        /// <returns></returns>
        public string GetFinalfilename() {
            // Resolves the path for the current date. If that file exists and exceeds MaxFileSize
            // megabytes, it is renamed to a timestamped name and the original path is still
            // returned, so the next write starts a new file under the same name. Example:
            // MaxFileSize 10 gives a limit of 10 * 1024 * 1024 = 10485760 bytes.
            string sFileName = this.modFileName(this.FileRootName);
            string sFile = this.GetRealFile(sFileName);
            if (string.IsNullOrEmpty(sFile))
                return sFile;

            try {
                System.IO.FileInfo fi = new FileInfo(sFile);
                if (!fi.Exists)
                    return sFile;
                if (this._MaxFileSize > 0 && fi.Length > (this._MaxFileSize * 1024d * 1024d)) {
                    string nextFile = this.GetNewFilename(sFile);
                    // If a renamed file with the same minute stamp already exists, the move is
                    // skipped and the current file keeps growing. Any IO error is ignored and the
                    // path is returned as is.
                    if (!File.Exists(nextFile))
                        System.IO.File.Move(sFile, nextFile);
                }
            } catch {
            }

            return sFile;
        }
        /// <summary>
        /// find a date log in a text file
        /// </summary>
        /// <param name="dt">date to find</param>
        /// <param name="sFile">filename</param>
        /// <returns></returns>
        protected int[] findDateinText(DateTime dt, string sFile) {
            // Returns {first row, row count} for the lines containing the date as formatted by
            // LibDate.FormatDdMmYyyy; the count is -1 when the file is missing or no line matches.
            // Example: matches on rows 3, 4 and 5 give {3, 3}. Matches on rows 0 and 1 give {0,
            // 2}, because a match on row 0 keeps the start at 0.
            bool skipChange = false;
            bool zeroRow = false;
            int[] iStartandRow = new int[2];
            iStartandRow[0] = 0;
            iStartandRow[1] = -1;
            if (!System.IO.File.Exists(sFile)) return iStartandRow;

            string[] sLines = System.IO.File.ReadAllLines(sFile);
            string[] sSearch = new string[1];
            for (var x = 0; x < sLines.Length; x++) {
                sSearch[0] = LibDate.FormatDdMmYyyy(dt);
                if (sLines[x].IndexOf(sSearch[0]) > -1) {
                    if (x == 0) zeroRow = true;
                    if (x > 0 && skipChange == false && zeroRow == false) {
                        iStartandRow[0] = x;
                        skipChange = true;
                    }
                    iStartandRow[1] += 1;
                }
            }
            // The counter started at -1, so after n matches it holds n - 1; this adds one back and
            // leaves -1 only when nothing matched.
            if (iStartandRow[1] > -1) iStartandRow[1] += 1;
            return iStartandRow;
        }

        protected override void ExecuteDoWork(object o) {
            if (this.OnTick != null)
                this.OnTick(DateTime.UtcNow);

            if (queue == null || queue.Count == 0)
                return;

            // With CacheValueInSeconds above 0, the queue is written only when the interval has
            // passed, Cancel is set, or more than 60 entries are waiting. Otherwise every call
            // drains it.
            if (CacheValueInSeconds > 0) {
                var dt = DateTime.UtcNow.ToOADate();
                // CacheValueInSeconds / 86400 converts seconds into the day fraction that OA dates
                // use; 20 seconds is about 0.000231 days.
                if ((dt - this.dLastTimeWriteCache) > (CacheValueInSeconds / 86400d) || this.Cancel || this.queue.Count > 60) {
                    dLastTimeWriteCache = DateTime.UtcNow.ToOADate();
                    this.Dequeue();
                }
            } else
                this.Dequeue();
        }

        /// <summary>
        /// Builds the rename target from the root that LibFile.GetFileRoot returns, then '_', the
        /// current time as yyyyMMdd_HHmm, then the original extension. Names are unique only to the
        /// minute.
        /// </summary>
        private string GetNewFilename(string sfile) {
            string sFileRoot = LibFile.GetFileRoot(sfile);
            string sExt = Path.GetExtension(sfile);
            string sNewFile = null;

            sNewFile = sFileRoot + string.Format("_{0:yyyyMMdd_HHmm}", DateTime.Now) + sExt;

            return sNewFile;
        }

        /// <summary>
        /// A day counts as logged when getFileFromDate returns a non-empty file name.
        /// </summary>
        private bool hasLogFile(DateTime dt) {
            string sFile = this.getFileFromDate(dt).FileName;
            if (!string.IsNullOrEmpty(sFile))
                return true;
            return false;
        }

        private string controlFileFormat(string sRow) {
            if (string.IsNullOrEmpty(sRow))
                return string.Empty;
            sRow = sRow.Trim();
            return sRow;
        }

        private ENUM_LogType getEnumFromString(string sEnum) {
            // Maps the type text read from a line to ENUM_LogType through
            // EnumDescription.GetValue.
            return (ENUM_LogType)EnumDescription.GetValue(typeof(ENUM_LogType), sEnum);
        }

        protected string modFileName(string sFileName) {
            return this.modFileName(sFileName, DateTime.Now);
        }
        /// <summary>
        /// evaluate parameters for a Filename
        /// </summary>
        /// <param name="sFileName"></param>
        /// <param name="dt"></param>
        /// <returns></returns>
        protected string modFileName(string sFileName, DateTime dt) {

            // Replaces %y/%Y with the four-digit year, %m/%M with the two-digit month and %d/%D
            // with the two-digit day of dt, so "app_%y%m" becomes app_ followed by the year and
            // month digits. A null or empty name gives an empty string, which GetFinalfilename
            // then passes to GetRealFile.
            if (string.IsNullOrEmpty(sFileName))
                return string.Empty;

            sFileName = sFileName.Replace("%y", dt.ToString("yyyy"));
            sFileName = sFileName.Replace("%m", dt.ToString("MM"));
            sFileName = sFileName.Replace("%d", dt.ToString("dd"));
            sFileName = sFileName.Replace("%Y", dt.ToString("yyyy"));
            sFileName = sFileName.Replace("%M", dt.ToString("MM"));
            sFileName = sFileName.Replace("%D", dt.ToString("dd"));

            return sFileName;
        }

        /// <summary>
        /// Requests cancellation if the worker is busy (Dequeue checks this through
        /// CancellationPending), then unhooks and disposes the worker. The field is cleared even if
        /// any step throws.
        /// </summary>
        private void DisposeBackgroundWorker() {
            if (this._bwLog == null) return;
            try {
                if (this._bwLog.IsBusy) _bwLog.CancelAsync();
                this._bwLog.DoWork -= ThreadLog_DoWork;
                this._bwLog.Dispose();
            } catch { } finally {
                this._bwLog = null;
            }
        }

        private void CreateBackgroundWorker() {
            _bwLog = new System.ComponentModel.BackgroundWorker();
            _bwLog.WorkerSupportsCancellation = true;
            this._bwLog.DoWork += ThreadLog_DoWork;
        }

        /// <summary>
        /// Takes entries one at a time until the queue is empty or the worker's cancellation is
        /// pending. TryEnter is used so a held lock does not block the drainer; when it fails, the
        /// loop retries after the short wait. Writing happens after the lock is released, so AddLog
        /// callers are not held up by file IO.
        /// </summary>
        private void Dequeue() {
            if (this.queue == null) return;
            if (queue.Count == 0)
                return;

            while (!false) {
                if (_bwLog != null && _bwLog.CancellationPending) return;

                if (this.queue == null)
                    return;

                if (queue.Count == 0)
                    return;

                LibSystem.ShortWaitMsec(1);

                if (!System.Threading.Monitor.TryEnter(queue))
                    continue;

                STRUCT_Log log = new STRUCT_Log();
                try {
                    log = this.queue.Dequeue();
                } catch {
                    return;
                } finally {
                    Monitor.Exit(queue);
                }

                // Entries that report IsNullOrEmpty are dequeued but not written; the purge check
                // still runs after each entry.
                if (log.IsNullOrEmpty() == false)
                    PrepareWriting(log);
                this.CheckPurgeOldLogs(System.DateTime.Now);
            }
        }

        private void ThreadLog_DoWork(object sender, DoWorkEventArgs e) {
            this.Dequeue();
        }

        /// <summary>
        /// Lets PurgeOldLogs run at most once per day. Because lastCheckOldLogs starts at MinValue,
        /// the first write triggers a purge.
        /// </summary>
        private void CheckPurgeOldLogs(DateTime dt) {
            if (dt.Subtract(this.lastCheckOldLogs).TotalDays < 1d)
                return;
            this.lastCheckOldLogs = dt;
            this.PurgeOldLogs(dt);
        }

        /// <summary>
        /// Returns the writer's result, or false when there is no LogWriter or an exception occurs;
        /// when the resolved path is empty nothing is written.
        /// </summary>
        private bool PrepareWriting(STRUCT_Log log) {
            if (this.LogWriter == null)
                return false;
            try {
                string sFile = this.GetFinalfilename();
                if (!string.IsNullOrEmpty(sFile))
                    return this.LogWriter.WriteLog(log, sFile);
            } catch {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Explicit interface implementation that disposes only the background worker.
        /// </summary>
        void IDisposable.Dispose() {
            this.DisposeBackgroundWorker();
        }
    }
}

/*
 * Runs an external program and watches it until it ends, fails or times out, reporting progress
 * from the growth of an output file and optionally capturing its stdout and stderr. A caller
 * configures a run with Initialize, launches it with StartProcessing and may stop it with
 * KillProcessing. StartProcessing waits up to about two seconds for the program to respond, then
 * hands off to a BackgroundWorker that polls the file. The Exited handler, the worker thread and
 * the output readers share the _processRunning, _killProcessRequest and _processCompleted flags
 * and one stopwatch. The worker's stored result becomes FpCompletionReport in RunWorkerCompleted,
 * while FpProgressReport is raised from the worker thread itself.
 */
using System;
using System.Diagnostics;
using System.ComponentModel;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;


namespace TelneRel
{
    /// <summary>
    /// Exposed to COM with no generated class interface, so COM clients reach it through
    /// IFileProcessor and receive events through the IFileProcessorEvents source interface.
    /// </summary>
    [ComVisible(true)]
    [Guid("65708B72-5DD9-416A-A0D5-19B5452659D6")]
    [ComSourceInterfaces(typeof(IFileProcessor), typeof(IFileProcessorEvents))]
    [ClassInterface(ClassInterfaceType.None)]
    public class FileProcessor : IDisposable, IFileProcessor
    {
        /// <summary>
        /// Set once by Dispose(bool) and read by IsDisposed; a second Dispose call then does
        /// nothing.
        /// </summary>
        bool disposed = false;

        /// <summary>
        /// writtenBytes is the current output file length, percent stays -1 unless an expected size
        /// above zero is set, and elapsedMSec is measured from process launch.
        /// </summary>
        public delegate void ProgressEventHandler(long writtenBytes, double percent, double elapsedMSec);
        /// <summary>
        /// Raised at most once per monitored run, with the result EndMonitoring stored; a run that
        /// ends because of disposal stores no result and produces no call.
        /// </summary>
        public delegate void CompletionEventHandler(ProcessingResult res, double elapsedMSec);

        /// <summary>
        /// Raised on the monitor's worker thread after each successful read of the output file
        /// size.
        /// </summary>
        public event ProgressEventHandler FpProgressReport;
        public event CompletionEventHandler FpCompletionReport;

        /// <summary>
        /// In ProcessEvents mode these forward each line with its original args; in ProcessStreams
        /// mode they are raised with null args after each newline or drained buffer, so handlers
        /// must read ProcessOutputList or ProcessErrorList instead.
        /// </summary>
        public event DataReceivedEventHandler OutputDataReceived;
        public event DataReceivedEventHandler ErrorDataReceived;

        private string _processPath;
        private string _processParameteres;
        private string _fileToMonitor;

        /// <summary>
        /// A single Process instance is reused for every run; Initialize only ever turns redirect
        /// and window options on, so settings from an earlier call stay in its StartInfo.
        /// </summary>
        private Process _process;

        /// <summary>
        /// Reader threads used only in ProcessStreams mode; they are null when no stream reading is
        /// active.
        /// </summary>
        private Thread stdoutThread;
        private Thread stderrThread;

        /// <summary>
        /// Set before launch and cleared on exit or on any failed start; IsBusy reads it.
        /// </summary>
        private bool _processRunning = false;
        /// <summary>
        /// Set by KillProcessing and KillFaultedProcess so that process_Exited does not mark a
        /// killed run as completed.
        /// </summary>
        private bool _killProcessRequest = false;
        /// <summary>
        /// Set only by process_Exited for an exit that no kill requested; both the startup wait and
        /// the monitor stop waiting once it is true.
        /// </summary>
        private bool _processCompleted = false;

        /// <summary>
        /// Expected final size in bytes; zero or less disables the percent calculation.
        /// </summary>
        private long _expectedOutputFileSize;
        /// <summary>
        /// Monitor timeout in milliseconds, compared against the sum of poll sleeps rather than
        /// wall time; the default is 600000, ten minutes.
        /// </summary>
        private int _timeout;
        /// <summary>
        /// Poll interval in milliseconds for the initial file wait and the size loop; the default
        /// is 500.
        /// </summary>
        private int _sizeCheckMsecStep;

        /// <summary>
        /// Runs _bgwMonitor_DoWork; only one run at a time, since RunWorkerAsync throws
        /// InvalidOperationException while it is busy.
        /// </summary>
        private BackgroundWorker _bgwMonitor;

        /// <summary>
        /// Replaced by new lists on each Initialize; in ProcessEvents mode each entry is one line,
        /// in ProcessStreams mode each entry is one character.
        /// </summary>
        private List<string> _processOutput;
        private List<string> _processError;

        private CaptureOutputMode _captureOutput = CaptureOutputMode.None;
        /// <summary>
        /// Only stored and returned through OutputTmpPath; Initialize resets it to empty.
        /// </summary>
        private string _outputTmpPath;

        /// <summary>
        /// Started at launch and stopped by process_Exited; its elapsed time drives the two-second
        /// startup limit, the five-second wait for the output file and every reported elapsed time.
        /// </summary>
        private Stopwatch _stopWatch;

        /// <summary>
        /// Checked at the top of each monitor pass so that a worker still running during Dispose
        /// returns without storing a result.
        /// </summary>
        private bool _isDiposing = false;
        /// <summary>
        /// Holds the reason for the latest failure; neither Initialize nor StartProcessing clears
        /// it, so it can still describe an earlier run.
        /// </summary>
        private string _lastError;

        /// <summary>
        /// Creates the process and worker with default timing but does not call Initialize, so
        /// Initialize must run before StartProcessing, which needs the stopwatch and output lists
        /// Initialize creates.
        /// </summary>
        public FileProcessor()
        {
            _process = new Process();
            // Exited fires only because Initialize sets EnableRaisingEvents.
            _process.Exited += process_Exited;

            _bgwMonitor = new BackgroundWorker();
            _bgwMonitor.DoWork += _bgwMonitor_DoWork;
            _bgwMonitor.RunWorkerCompleted += _bgwMonitor_RunWorkerCompleted;
            
            // Initialize removes these subscriptions again and re-adds them only for ProcessEvents
            // mode.
            _process.OutputDataReceived += _process_OutputDataReceived;
            _process.ErrorDataReceived += _process_ErrorDataReceived;
            
            _timeout = 10 * 60 * 1000;
            _sizeCheckMsecStep = 500;

            // Only this constructor sets WorkingDirectory; after the other one it stays null until
            // assigned. An empty value makes the started process use the current directory.
            WorkingDirectory = string.Empty;
        }

        /// <summary>
        /// Same setup as the parameterless constructor, followed by Initialize with expected size
        /// -1 and a hidden window; the output event subscriptions are made inside Initialize.
        /// </summary>
        public FileProcessor(string processPath, string processParameters, string fileToMonitor,
            CaptureOutputMode captureOutputMode = CaptureOutputMode.None)
        {
            _process = new Process();
            _process.Exited += process_Exited;

            _bgwMonitor = new BackgroundWorker();
            _bgwMonitor.DoWork += _bgwMonitor_DoWork;
            _bgwMonitor.RunWorkerCompleted += _bgwMonitor_RunWorkerCompleted;

            _timeout = 10 * 60 * 1000;
            _sizeCheckMsecStep = 500;

            Initialize(processPath, processParameters, fileToMonitor, captureOutputMode);
        }

        /// <summary>
        /// The shorter overloads pass expectedSize -1, which turns off the percent calculation, and
        /// showCommandWindow false.
        /// </summary>
        public void Initialize(string processPath, string processParameters, string fileToMonitor)
        {
            Initialize(processPath, processParameters, fileToMonitor, CaptureOutputMode.None, -1, false);
        }
        public void Initialize(string processPath, string processParameters, string fileToMonitor, CaptureOutputMode captureOutputMode)
        {
            Initialize(processPath, processParameters, fileToMonitor, captureOutputMode, -1, false);
        }

        [ComVisible(true)]
        public void Initialize(string processPath, string processParameters,
            string fileToMonitor, CaptureOutputMode captureOutputMode, long expectedSize)
        {
            Initialize(processPath, processParameters, fileToMonitor, captureOutputMode, expectedSize, false);
        }

        /// <summary>
        /// Prepares a run by storing the command and monitored file and resetting the kill request,
        /// output lists and temp path. It also sets StartInfo and the output events for the chosen
        /// capture mode, and it can be called again between runs.
        /// </summary>
        public void Initialize(string processPath, string processParameters,
           string fileToMonitor, CaptureOutputMode captureOutputMode, long expectedSize,bool showCommandWindow)
        {
            _processPath = processPath;
            _processParameteres = processParameters;
            _fileToMonitor = fileToMonitor;

            _killProcessRequest = false;
            _expectedOutputFileSize = expectedSize;
            _captureOutput = captureOutputMode;

            _processError = new List<string>();
            _processOutput = new List<string>();

            _outputTmpPath = string.Empty;

            // Needed for process_Exited to fire, and that handler is the only place
            // _processCompleted becomes true.
            _process.EnableRaisingEvents = true;
        
            // Removing first keeps exactly one subscription per handler however often Initialize
            // runs; removing a handler that is not attached does nothing.
            _process.OutputDataReceived -= _process_OutputDataReceived;
            _process.ErrorDataReceived -= _process_ErrorDataReceived;

            // Every capture mode needs redirected streams, and redirection requires
            // UseShellExecute to be false.
            if (captureOutputMode != CaptureOutputMode.None)
            {
                _process.StartInfo.UseShellExecute = false;
                _process.StartInfo.RedirectStandardOutput = true;
                _process.StartInfo.RedirectStandardError = true;

                if (!showCommandWindow)
                    _process.StartInfo.CreateNoWindow = true;
            }
                       
            // Lines reach these handlers only after StartProcessing calls BeginOutputReadLine and
            // BeginErrorReadLine.
            if (captureOutputMode == CaptureOutputMode.ProcessEvents)
            {
                _process.OutputDataReceived += _process_OutputDataReceived;
                _process.ErrorDataReceived += _process_ErrorDataReceived;
            }
            else
            {
                // In ProcessStreams mode the reader threads started by StartProcessing do the
                // reading, so nothing is subscribed here.
                if (captureOutputMode == CaptureOutputMode.ProcessStreams)
                {
                }
                else
                {
                    if (!showCommandWindow)
                        _process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
                }
            }

            // CancelAsync in KillProcessing throws unless cancellation is supported.
            _bgwMonitor.WorkerReportsProgress = true;
            _bgwMonitor.WorkerSupportsCancellation = true;

            // A fresh stopwatch per Initialize; StartProcessing resets and starts it at launch.
            _stopWatch = new Stopwatch();
        }

        /// <summary>
        /// Runs on a thread-pool thread for each stderr line; a null Data marks the end of the
        /// stream and is dropped rather than stored.
        /// </summary>
        private void _process_ErrorDataReceived(object sender, DataReceivedEventArgs e)
        {
            if (e.Data == null) return;
          
            _processError.Add(e.Data);

            if (ErrorDataReceived != null)
                ErrorDataReceived.Invoke(sender, e);
        }

        private void _process_OutputDataReceived(object sender, DataReceivedEventArgs e)
        {
            if (e.Data == null) return;
           
            _processOutput.Add(e.Data);

            if (OutputDataReceived != null) OutputDataReceived.Invoke(sender, e);
        }

        /// <summary>
        /// Launches the configured process and returns true once it responds, or has already
        /// finished, within two seconds and the monitor is running. Every failure returns false
        /// with LastError set; on the two-second path no monitor is started, so no completion event
        /// follows.
        /// </summary>
        [ComVisible(true)]
        public bool StartProcessing()
        {
            // Set before launch so IsBusy is true for the whole call; each failure path below sets
            // it back to false.
            _processRunning = true;

            _process.StartInfo.FileName = _processPath;
            _process.StartInfo.Arguments = _processParameteres;
            _process.StartInfo.WorkingDirectory = WorkingDirectory;
            
            Console.WriteLine("Executing " + _processPath + " Arguments: " + _processParameteres);
          
            // Cleared per run so a kill or an exit left from the previous run does not end this
            // one at once.
            _killProcessRequest = false;
            _processCompleted = false;

            try
            {
                // making sure that a previous run has finished before giving another start
                if (_bgwMonitor.IsBusy) ShortWaitMsec(_sizeCheckMsecStep);

                // Start throws when the program cannot be run, which the catch below turns into
                // false with the message in LastError.
                if (_process.Start()) _processRunning = true;

                // Restarted right after launch, so the two-second limit here and the five-second
                // file wait in the monitor both count from this point.
                _stopWatch.Reset();
                _stopWatch.Start();

                // Polls every 50 ms. A process that exits after 300 ms leaves through
                // _processCompleted, while one that neither responds nor exits is given up after
                // 2000 ms.
                while (true)
                {
                    if (_stopWatch.ElapsedMilliseconds > 2000)
                    {
                        _processRunning = false;
                        _lastError = "Process is not responding";
                        return false;                
                    }
  
                    try
                    {
                        if (_processCompleted)
                        {
                            break;
                        }

                        // Responding can throw, for example once the process has exited. The
                        // exception is swallowed and the check is retried after 50 ms. Off
                        // Windows there is no window to ask (Mono always answers false): a
                        // process that is running counts as responding.
                        if  (Environment.OSVersion.Platform != PlatformID.Win32NT ? !_process.HasExited : _process.Responding)
                        {
                            break;
                            
                        }
                    }
                    catch (Exception)
                    {
                    }

                    ShortWaitMsec(50);
                }

                // Asynchronous line reading can only begin after Start; in ProcessEvents mode it
                // feeds _process_OutputDataReceived and _process_ErrorDataReceived.
                if (_captureOutput == CaptureOutputMode.ProcessEvents)
                {
                    _process.BeginErrorReadLine();
                    _process.BeginOutputReadLine();
                }
                else if (_captureOutput == CaptureOutputMode.ProcessStreams)
                    StartProcessStreamsOutputRead();

                // Throws InvalidOperationException if the previous monitor is still busy after the
                // single wait above, and the catch then returns false.
                _bgwMonitor.RunWorkerAsync();

                Console.WriteLine("Executing process : " + _process.StartInfo.FileName + " "
                    + _process.StartInfo.Arguments);
            }
            catch (Exception exc)
            {
                _lastError = "Error starting process " + exc.Message;
                _processRunning = false;
                return false;
            }

            return true;
        }

        /// <summary>
        /// Kills the process and asks the monitor to stop, then waits briefly in 30 ms steps for
        /// the worker to finish. Setting the kill flag first keeps process_Exited from marking the
        /// run completed, so the monitor reports Aborted unless the process had already finished on
        /// its own. A Kill that throws, for example on an exited process, is ignored.
        /// </summary>
        [ComVisible(true)]
        public void KillProcessing()
        {
            _killProcessRequest = true;
            if (_process != null)
            {
                try
                {
                    _process.Kill();
                }
                catch (Exception)
                {
                }
            }

            if (_bgwMonitor.IsBusy)
            {
                _bgwMonitor.CancelAsync();
                // The wait gives up once the elapsed seconds pass the bound checked below, so this
                // method can return while the worker is still busy.
                DateTime d = DateTime.UtcNow;
                
                while (_bgwMonitor.IsBusy)
                {
                    if (DateTime.UtcNow.Subtract(d).TotalSeconds > 5.787037037037037e-05) {
                        break;
                    }

                    ShortWaitMsec(30);
                }
            }
        }

        /// <summary>
        /// Raised on a thread-pool thread when the process ends; stopping the stopwatch freezes the
        /// elapsed time used by later progress and completion reports.
        /// </summary>
        private void process_Exited(object sender, EventArgs e)
        {
            _stopWatch.Stop();
            _processRunning = false;

            if (!_killProcessRequest) _processCompleted = true;
        }

        /// <summary>
        /// Monitor loop on the worker thread. A first phase waits for the output file to appear,
        /// the process to finish or five seconds since launch. A second phase sleeps one step per
        /// pass and ends through EndMonitoring on cancellation, completion, timeout, a missing file
        /// or a stalled file. Each pass with a file reads its length, raises FpProgressReport and
        /// tracks how long the length has stayed the same.
        /// </summary>
        private void _bgwMonitor_DoWork(object sender, DoWorkEventArgs e)
        {
            int timeSpan = 0;
            long lastSize = 0;
            long currentSize = 0;
            // Stays -1 unless an expected size above zero is set, so progress then reports -1.
            double completion = -1;
            // Runs while the file size stays the same between polls and is reset when the size
            // changes.
            Stopwatch increaseStopWatch = new Stopwatch();

            while (true)
            {
                if (_processCompleted) break;
                
                if (_stopWatch.ElapsedMilliseconds > 5000)  {
                    break;
                }

                // With no file to monitor this wait is skipped; a file still missing after the
                // five seconds ends the run as Failed at the first size check below.
                if (string.IsNullOrEmpty(_fileToMonitor) || File.Exists(_fileToMonitor))
                {
                    break;
                }

                ShortWaitMsec(_sizeCheckMsecStep);
                
            }

            while (true)
            {
                // Returns without a result, so RunWorkerCompleted raises no completion event.
                if (_isDiposing) return; // this object is being destroyed..

                // Cancellation is checked before completion, so when both are pending the run
                // reports Aborted.
                if (_bgwMonitor.CancellationPending)
                {
                    EndMonitoring(ProcessingResult.Aborted, e);
                    return;
                }

                if (_processCompleted)
                {
                    EndMonitoring(ProcessingResult.Completed, e);
                    return;
                }

                // timeSpan counts only these sleeps, not time spent on file checks or progress
                // handlers; with the defaults the timeout fires after 1200 passes, since 1200 ×
                // 500 = 600000 ms.
                ShortWaitMsec(_sizeCheckMsecStep);
                
                timeSpan += _sizeCheckMsecStep;
                
                if (timeSpan >= _timeout)
                {
                    // On timeout the process is killed without setting the kill flag, and the
                    // result is Failed.
                    _lastError = "Reached processing timeout";
                    if (_process != null){
                        try{
                            _process.Kill();
                        }
                        catch (Exception)
                        {
                        }
                    }
                    EndMonitoring(ProcessingResult.Failed, e);
                    return;
                }

                // With no file configured the loop only waits for cancellation, completion or
                // timeout.
                if (string.IsNullOrEmpty(_fileToMonitor))
                {
                }
                else
                {
                    try
                    {
                        // A missing file ends the run as Failed at once, including one that never
                        // appeared during the first phase.
                        if (!File.Exists(_fileToMonitor))
                        {
                            _lastError = "Cannot find output file";
                            EndMonitoring(ProcessingResult.Failed, e);
                            return;
                        }

                        FileInfo info = new FileInfo(_fileToMonitor);
                        currentSize = info.Length;
                    }
                    catch (Exception)
                    {
                        // something happened: this condition could be temporary: leave timeout to catch it...
                        continue;
                    }

                    // Example: 250 bytes of an expected 1000 gives 25.0; a file larger than
                    // expected is capped at 100.
                    if (_expectedOutputFileSize > 0) completion = (currentSize * 100) / (double)_expectedOutputFileSize;
                    if (completion > 100) completion = 100;

                    if (FpProgressReport != null) FpProgressReport(currentSize, completion, _stopWatch.ElapsedMilliseconds);

                    //some intelligence.. check if the output is increasing.. if not the process may have faulted
                    if (currentSize == lastSize)
                    {
                        // The stall clock starts on the first pass with an unchanged size;
                        // lastSize starts at 0, so an empty file starts it at once.
                        if (!increaseStopWatch.IsRunning) increaseStopWatch.Start();

                        // if the output file size does not change for 60 minutes, kill the process
                        if (increaseStopWatch.Elapsed.TotalMinutes >= 60)
                        {
                            // The stall limit is wall time on the stall stopwatch, unlike the
                            // timeout, which sums poll sleeps.
                            _lastError = "The output file size has not increased in the last " + increaseStopWatch.Elapsed.TotalSeconds.ToString() + " seconds";

                            KillFaultedProcess(e);
                            return;
                        }
                    }
                    else
                    {
                        if (Debugger.IsAttached) Console.WriteLine("The output file took " +
                             increaseStopWatch.Elapsed.TotalSeconds.ToString() + " to increase size");

                        // Reset also stops the stopwatch, so it starts again on the next unchanged
                        // reading.
                        increaseStopWatch.Reset();
                    }

                    lastSize = currentSize;
                }
            }
        }

        /// <summary>
        /// Ends a stalled run. The kill flag keeps process_Exited from marking it completed, and
        /// the short pause gives the exit a moment before output reading is stopped and the Failed
        /// result is stored.
        /// </summary>
        private void KillFaultedProcess(DoWorkEventArgs e)
        {
            // start the cancellation process...
            _killProcessRequest = true;
            if (_process != null)
            {
                try{
                    _process.Kill();
                }
                catch (Exception){
                }
            }
            ShortWaitMsec(50);
            EndMonitoring(ProcessingResult.Failed, e);
        }

        /// <summary>
        /// Sleeps the calling thread; any exception, such as from an interrupt or an interval below
        /// -1, is swallowed and the caller simply continues.
        /// </summary>
        private void ShortWaitMsec(int interval)
        {
            try{
                Thread.Sleep(interval);
            }
            catch (Exception){
            }
        }

        /// <summary>
        /// Stops output capture for the mode in use and stores the result and elapsed time for
        /// RunWorkerCompleted; a cancel call that throws is ignored.
        /// </summary>
        private void EndMonitoring(ProcessingResult res,DoWorkEventArgs e)
        {
            if (_captureOutput == CaptureOutputMode.ProcessEvents)
            {
                try{
                    _process.CancelOutputRead();
                }
                catch (Exception){
                }

                try{
                    _process.CancelErrorRead();
                }
                catch (Exception){
                }
            }
            else if (_captureOutput == CaptureOutputMode.ProcessStreams)
                    StopMonitoringProcessStreamsOutput();

            // ElapsedTime is frozen at exit for a finished process; for a run that is still going
            // it is the time since launch.
            e.Result = new ResultHolder() { Res = res, ElapsedTime = _stopWatch.ElapsedMilliseconds };
        }

        /// <summary>
        /// Raises FpCompletionReport with the stored result; a missing result or one of another
        /// type, such as from a run ended by disposal, raises nothing.
        /// </summary>
        private void _bgwMonitor_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Result == null) return;
            ResultHolder r;

            try
            {
                r = (ResultHolder)e.Result;
            }
            catch (Exception)
            {
                return;
            }

            if (FpCompletionReport != null) FpCompletionReport(r.Res, r.ElapsedTime);
        }

        /// <summary>
        /// Carries the result and elapsed milliseconds from the worker thread to RunWorkerCompleted
        /// through DoWorkEventArgs.Result.
        /// </summary>
        private class ResultHolder
        {
            public ProcessingResult Res { get; set; }
            public long ElapsedTime { get; set; }
        }

        /// <summary>
        /// Starts one background reader thread per redirected stream after stopping any left from
        /// an earlier run; background threads do not keep the host process alive.
        /// </summary>
        private void StartProcessStreamsOutputRead()
        {
            StopMonitoringProcessStreamsOutput();

            if (_process.StartInfo.RedirectStandardOutput)
            {
                stdoutThread = new Thread(new ThreadStart(ReadStandardOutputThreadMethod));
                stdoutThread.IsBackground = true;
                stdoutThread.Start();
            }

            if (_process.StartInfo.RedirectStandardError)
            {
                stderrThread = new Thread(new ThreadStart(ReadStandardErrorThreadMethod));
                stderrThread.IsBackground = true;
                stderrThread.Start();
            }
        }

        /// <summary>
        /// Aborts the running threads that are reading the standard output and error streams of the process
        /// </summary>
        private void StopMonitoringProcessStreamsOutput()
        {
            try
            {
                if (stdoutThread != null)
                    stdoutThread.Abort();
            }
            catch (Exception ex)
            {
                Console.WriteLine("ProcessIoManager.StopReadThreads()-Exception caught on stopping stdout thread.\nException Message:\n"
                    + ex.Message + "\nStack Trace:\n" + ex.StackTrace);
            }
            try
            {
                if (stderrThread != null)
                    stderrThread.Abort();
            }
            catch (Exception ex)
            {
                Console.WriteLine("ProcessIoManager.StopReadThreads()-Exception caught on stopping stderr thread.\nException Message:\n"
                    + ex.Message + "\nStack Trace:\n" + ex.StackTrace);
            }

            // Both fields are cleared even when an abort throws, so a later start always creates
            // new threads.
            stdoutThread = null;
            stderrThread = null;
        }


        /// <summary>
        /// Receives the output stream of the process as it arrives. Depends on the ReadStream method to deal with the output ASAP to
        /// recevie a feeling of real-time reception.
        /// </summary>
        private void ReadStandardOutputThreadMethod()
        {
            try
            {
                int iOut;
                // Read blocks until a character arrives and returns -1 at end of stream, which
                // ends the thread once the process closes its output.
                while ((_process != null) && ((iOut = _process.StandardOutput.Read()) > -1))
                {
                    ReadStream(iOut, _process.StandardOutput, true);
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine("ProcessIoManager.ReadStandardOutputThreadMethod()- Exception caught:" + ex.Message 
                    + "\nStack Trace:" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Receives the error stream of the process as it arrives. Depends on the ReadStream method to deal with the output ASAP to
        /// recevie a feeling of real-time reception.
        /// </summary>
        private void ReadStandardErrorThreadMethod()
        {
            try
            {
                int iErr;
                // Same loop for stderr; any exception ends the thread after logging.
                while ((_process != null) && ((iErr = _process.StandardError.Read()) > -1))
                    ReadStream(iErr, _process.StandardError, false);
            }
            catch (Exception ex)
            {
                Console.WriteLine("ProcessIoManager.ReadStandardErrorThreadMethod()- Exception caught:" 
                    + ex.Message + "\nStack Trace:" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Appends the character the caller already read and then every character already buffered,
        /// one list entry per character. Output "ok" plus a newline becomes three entries and
        /// raises one notification at the newline and another once the buffer is drained. The lock
        /// on this object keeps the stdout and stderr threads from running this at the same time.
        /// </summary>
        private void ReadStream(int firstCharRead, StreamReader streamReader, bool isstdout)
        {
            List<string> listToStoreTheIo = null;
            if (isstdout)
                listToStoreTheIo = _processOutput;
            else
                listToStoreTheIo = _processError;

            lock (this)
            {
                // The first character is stored even when it is a newline or a null, with no
                // notification of its own until the buffer drains.
                listToStoreTheIo.Add(((char)firstCharRead).ToString());

                while (streamReader.Peek() > -1)
                {
                    int current = streamReader.Read();

                    //do not copy nulls to incoming character buffer
                    if (0 == current) continue;

                    listToStoreTheIo.Add(((char)current).ToString());

                    //if return character found this package is loaded, so broadcast the line, and start a new package.
                    if (10 == current)
                        NotifyStreamRead(isstdout);
                }

                //code here will execute only when Peek < 0 which is when the send buffer is empty, good time to notify
                NotifyStreamRead(isstdout);
            }
        }

        /// <summary>
        /// Notifies the subscribers of OutputDataReceived or ErrorDataReceived that data has been received.
        /// </summary>
        private void NotifyStreamRead(bool isstdout)
        {
            if (isstdout)
            {
                if (OutputDataReceived != null)
                    OutputDataReceived(this, null);
            }
            else
            {
                if (ErrorDataReceived != null)
                    ErrorDataReceived(this, null);
            }
        }

        /// <summary>
        /// In milliseconds of summed poll sleeps; the monitor reads it on each pass, so a change
        /// during a run takes effect at once.
        /// </summary>
        [ComVisible(true)]
        public int Timeout
        {
            get { return _timeout; }
            set { _timeout = value; }
        }

        /// <summary>
        /// Read on each poll, so a change during a run affects the next percent; Initialize
        /// overwrites it.
        /// </summary>
        [ComVisible(true)] 
        public long ExpectedOutputFileSize
        {
            get { return _expectedOutputFileSize; }
            set { _expectedOutputFileSize = value; }
        }

        /// <summary>
        /// True while the monitor runs or the process is flagged running; after an exit it stays
        /// true until the worker finishes its last pass.
        /// </summary>
        [ComVisible(true)] 
        public bool IsBusy
        {
            get { return _bgwMonitor.IsBusy || _processRunning; }
        }

        /// <summary>
        /// Returns a copy; ProcessOutputList returns the live list that capture keeps appending to.
        /// </summary>
        [ComVisible(true)]
        public string[] ProcessOutput
        {
            get { return _processOutput.ToArray(); }
        }

        [ComVisible(true)]
        public string[] ProcessError
        {
            get { return _processError.ToArray(); }
        }

        /// <summary>
        /// The same list instance until the next Initialize replaces it, and reader threads may
        /// still be adding to it.
        /// </summary>
        public List<string> ProcessOutputList
        {
            get
            { 
                return _processOutput;
            }
        }

        public List<string> ProcessErrorList
        {
            get
            {
                return _processError;
            }
        }

        [ComVisible(true)]
        public string OutputTmpPath
        {
            get { return _outputTmpPath; }
            set { _outputTmpPath = value; }
        }

        public object Tag { get; set; }

        /// <summary>
        /// Also the amount added to the timeout counter per pass, so both the poll rate and the
        /// timeout accounting follow it.
        /// </summary>
        [ComVisible(true)]
        public int SizeCheckMsecStep
        {
            get { return _sizeCheckMsecStep; }
            set { _sizeCheckMsecStep = value; }
        }

        public string WorkingDirectory { get; set; }

        [ComVisible(true)] 
        public string LastError
        {
            get
            {
                return _lastError;
            }
        }

        [ComVisible(true)] 
        public void Dispose()
        {
            // Take this object off of the finalization queue
            // and prevent finalization code for this object
            // from executing a second time.

            Dispose(true);
            GC.SuppressFinalize(this);
        }
        // Dispose(bool disposing) executes in two distinct scenarios.
        // If disposing equals true, the method has been called directly
        // or indirectly by a user's code. Managed and unmanaged resources
        // can be disposed.
        // If disposing equals false, the method has been called by the
        // runtime from inside the finalizer and you should not reference
        // other objects. Only unmanaged resources can be disposed.
        [ComVisible(true)]
        public bool IsDisposed { get { return disposed; } }
        private void Dispose(bool disposing)
        {
            // Check to see if Dispose has already been called.
            if (!disposed)
            {
                // If disposing equals true, dispose all managed
                // and unmanaged resources.
                if (disposing)
                {
                    // this flag is used because it seems necessary sometimes to dispose backgroundworker
                    // from inside its code, the flag provides a way to avoid that
                    _isDiposing = true;
                    // Dispose managed resources.
                    if (_process != null) _process.Dispose();
                    if (_bgwMonitor != null) _bgwMonitor.Dispose();
                    _isDiposing = false;
                }
                // Note disposing has been done.
                disposed = true;
            }
        }
        // This destructor will run only if the Dispose method
        // does not get called.
        // It gives your base class the opportunity to finalize.
        // Do not provide destructors in types derived from this class.
        ~FileProcessor()
        {
            // Do not re-create Dispose clean-up code here.
            // Calling Dispose(false) is optimal in terms of
            // readability and maintainability.

            Dispose(false);
        }
    }
}

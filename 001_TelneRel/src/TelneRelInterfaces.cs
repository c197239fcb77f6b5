/*
 * Dispatch-based COM contracts. One runs an external process while watching an output file, with
 * timeouts, size checks and captured output. The other carries callbacks that report progress as
 * bytes, percent and elapsed milliseconds, then a final result.
 */
using System;
using System.Runtime.InteropServices;

namespace TelneRel
{
    [ComVisible(true)]
    [Guid("659F4DE4-9028-4924-AB10-7ACA20C562D8")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IFileProcessor
    {
        /// <summary>
        /// Defaults become optional in the exported type library, so clients may omit the capture
        /// mode, which then is None, and the expected size, which then is -1.
        /// </summary>
        void Initialize(string processPath, string processParameters, string fileToMonitor, CaptureOutputMode captureOutputMode = CaptureOutputMode.None, long expectedSize = -1);
        Boolean StartProcessing();
        void KillProcessing();
        Int32 Timeout { get; set; }
        Int64 ExpectedOutputFileSize { get; set; }
        Boolean IsBusy { get; }
        String[] ProcessOutput { get; }
        String[] ProcessError { get; }
        Int32 SizeCheckMsecStep { get; set; }
        String LastError { get; }
        void Dispose();
        Boolean IsDisposed { get; }
    }

    [Guid("8FFC55A7-04D9-4BD7-BEF9-E4CA2957EC3E")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComVisible(true)]
    public interface IFileProcessorEvents
    {
        void FpProgressReport(Int64 writtenBytes, Double percent, Double elapsedMSec);
        void FpCompletionReport(ProcessingResult res, Double elapsedMSec);
    }
}

/*
 * Shared enums. The two COM-visible ones reach COM clients as numbers, Completed 0 through Failed
 * 2, so reordering their members changes what clients receive.
 */
using System.Runtime.InteropServices;

namespace TelneRel
{
    [ComVisible(true)]
    public enum CaptureOutputMode
    {
        ProcessEvents,
        ProcessStreams,
        None
    }

    [ComVisible(true)]
    public enum ProcessingResult
    {
        Completed,
        Aborted,
        Failed
    }

    public enum MeterScale
    {
        Analog,
        Log10,
    }

    public enum SerializedFormat
    {
        Binary,
        Document
    }
}

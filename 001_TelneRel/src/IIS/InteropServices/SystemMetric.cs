namespace TelneRel.IIS.InteropServices
{
    /// <summary>The GetSystemMetrics indexes: the primary screen's width and height in pixels.</summary>
    internal enum SystemMetric
    {
        SM_CXSCREEN = 0,
        SM_CYSCREEN = 1
    }
}

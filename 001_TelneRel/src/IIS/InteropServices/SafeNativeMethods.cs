/*
 * Imports GetSystemMetrics from user32.dll; SetLastError lets callers read the Win32 error code
 * afterwards.
 */
using System.Runtime.InteropServices;

namespace TelneRel.IIS.InteropServices
{
    static class SafeNativeMethods
    {
        [DllImport("user32.dll", SetLastError = true)]
        internal static extern int GetSystemMetrics(SystemMetric smIndex);
    }
}

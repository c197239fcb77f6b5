using System;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;

namespace TelneRel.Functions.SystemInfo
{
    /// <summary>
    /// System helpers.
    /// </summary>
    public static class LibSystem
    {
        /// <summary>
        /// Waits the given milliseconds. On a thread that runs a message loop the screen keeps
        /// answering: pending window messages are handled while it waits.
        /// </summary>
        public static void ShortWaitMsec(double msec)
        {
            if (msec <= 0) return;
            if (!Application.MessageLoop)
            {
                Thread.Sleep(TimeSpan.FromMilliseconds(msec));
                return;
            }
            Stopwatch sw = Stopwatch.StartNew();
            while (sw.Elapsed.TotalMilliseconds < msec)
            {
                Application.DoEvents();
                Thread.Sleep(1);
            }
        }
    }
}

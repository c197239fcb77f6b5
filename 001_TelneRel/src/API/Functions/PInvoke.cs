using System;
using System.Runtime.InteropServices;

namespace TelneRel.API.Functions
{
    /// <summary>user32's SendMessage; off Windows it does nothing and answers 0.</summary>
    public static class PInvoke
    {
        [DllImport("user32.dll", EntryPoint = "SendMessage")]
        private static extern int NativeSendMessage(IntPtr hWnd, int msg, int wParam, int lParam);

        public static int SendMessage(IntPtr hWnd, int msg, int wParam, int lParam)
        {
            return API.IsWindows ? NativeSendMessage(hWnd, msg, wParam, lParam) : 0;
        }
    }
}

using System;
using System.Runtime.InteropServices;
using System.Text;

namespace TelneRel.API
{
    /// <summary>
    /// Windows API calls (user32, kernel32, comdlg32) with the structures they take. Off Windows
    /// there is no such API: each call then does nothing and answers "failed" (false, zero or
    /// IntPtr.Zero), so that the caller's own code goes on.
    /// </summary>
    public static class API
    {
        public const int GWL_STYLE = -16;
        public const int WM_SYSCOMMAND = 0x0112;
        public const int SC_MAXIMIZE = 0xF030;
        public const int WS_BORDER = 0x00800000;
        public const int WS_DLGFRAME = 0x00400000;
        public const uint SWP_NOSIZE = 0x0001;
        public const uint SWP_NOMOVE = 0x0002;
        public const uint SWP_NOZORDER = 0x0004;
        public const uint SWP_FRAMECHANGED = 0x0020;

        internal static bool IsWindows { get { return Environment.OSVersion.Platform == PlatformID.Win32NT; } }

        [StructLayout(LayoutKind.Sequential)]
        public struct RECT { public int left, top, right, bottom; }

        [StructLayout(LayoutKind.Sequential)]
        public struct POINT { public int X, Y; }

        [StructLayout(LayoutKind.Sequential)]
        public struct NMHDR { public IntPtr hwndFrom; public IntPtr idFrom; public int code; }

        /// <summary>The block a file dialog's WM_NOTIFY points to.</summary>
        [StructLayout(LayoutKind.Sequential)]
        public struct OfNotify { public NMHDR hdr; public IntPtr lpOFN; public IntPtr pszFile; }

        public delegate IntPtr OfnHookProc(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct OpenFileName
        {
            public int lStructSize;
            public IntPtr hwndOwner;
            public IntPtr hInstance;
            public IntPtr lpstrFilter;
            public IntPtr lpstrCustomFilter;
            public int nMaxCustFilter;
            public int nFilterIndex;
            public IntPtr lpstrFile;
            public int nMaxFile;
            public IntPtr lpstrFileTitle;
            public int nMaxFileTitle;
            public IntPtr lpstrInitialDir;
            public IntPtr lpstrTitle;
            public int Flags;
            public short nFileOffset;
            public short nFileExtension;
            public IntPtr lpstrDefExt;
            public IntPtr lCustData;
            public OfnHookProc lpfnHook;
            public IntPtr lpTemplateName;
            public IntPtr pvReserved;
            public int dwReserved;
            public int FlagsEx;
        }

        /// <summary>An empty dialog template: a child window with no controls, for a file dialog's hook.</summary>
        [StructLayout(LayoutKind.Sequential, Pack = 2)]
        public struct DlgTemplate
        {
            public int style;
            public int dwExtendedStyle;
            public short cdit;
            public short x, y, cx, cy;
            public short menu, windowClass, title;
        }

        private static class Native
        {
            [DllImport("kernel32.dll")] public static extern int AllocConsole();
            [DllImport("kernel32.dll")] public static extern bool FreeConsole();
            [DllImport("comdlg32.dll")] public static extern int CommDlgExtendedError();
            [DllImport("comdlg32.dll", CharSet = CharSet.Unicode)] public static extern bool GetOpenFileName(ref OpenFileName ofn);
            [DllImport("comdlg32.dll", CharSet = CharSet.Unicode)] public static extern bool GetSaveFileName(ref OpenFileName ofn);
            [DllImport("user32.dll", EntryPoint = "FindWindow", CharSet = CharSet.Unicode)] public static extern IntPtr FindWindowByCaption(IntPtr className, string caption);
            [DllImport("user32.dll")] public static extern bool GetClientRect(IntPtr hWnd, ref RECT rect);
            [DllImport("user32.dll")] public static extern bool GetWindowRect(IntPtr hWnd, ref RECT rect);
            [DllImport("user32.dll")] public static extern IntPtr GetDlgItem(IntPtr hDlg, int id);
            [DllImport("user32.dll")] public static extern IntPtr GetParent(IntPtr hWnd);
            [DllImport("user32.dll")] public static extern IntPtr SetParent(IntPtr child, IntPtr parent);
            [DllImport("user32.dll")] public static extern int GetWindowLong(IntPtr hWnd, int index);
            [DllImport("user32.dll", CharSet = CharSet.Unicode)] public static extern IntPtr LoadCursorFromFile(string fileName);
            [DllImport("user32.dll")] public static extern bool MoveWindow(IntPtr hWnd, int x, int y, int width, int height, bool repaint);
            [DllImport("user32.dll")] public static extern bool ScreenToClient(IntPtr hWnd, ref POINT point);
            [DllImport("user32.dll", CharSet = CharSet.Unicode)] public static extern uint SendMessage(IntPtr hWnd, uint msg, int wParam, StringBuilder lParam);
        }

        public static int AllocConsole() { return IsWindows ? Native.AllocConsole() : 0; }
        public static bool FreeConsole() { return IsWindows && Native.FreeConsole(); }
        public static int CommDlgExtendedError() { return IsWindows ? Native.CommDlgExtendedError() : 0; }
        public static bool GetOpenFileName(ref OpenFileName ofn) { return IsWindows && Native.GetOpenFileName(ref ofn); }
        public static bool GetSaveFileName(ref OpenFileName ofn) { return IsWindows && Native.GetSaveFileName(ref ofn); }
        public static IntPtr FindWindowByCaption(IntPtr className, string caption) { return IsWindows ? Native.FindWindowByCaption(className, caption) : IntPtr.Zero; }
        public static bool GetClientRect(IntPtr hWnd, ref RECT rect) { return IsWindows && Native.GetClientRect(hWnd, ref rect); }
        public static bool GetWindowRect(IntPtr hWnd, ref RECT rect) { return IsWindows && Native.GetWindowRect(hWnd, ref rect); }
        public static IntPtr GetDlgItem(IntPtr hDlg, int id) { return IsWindows ? Native.GetDlgItem(hDlg, id) : IntPtr.Zero; }
        public static IntPtr GetParent(IntPtr hWnd) { return IsWindows ? Native.GetParent(hWnd) : IntPtr.Zero; }
        public static IntPtr SetParent(IntPtr child, IntPtr parent) { return IsWindows ? Native.SetParent(child, parent) : IntPtr.Zero; }
        public static int GetWindowLong(IntPtr hWnd, int index) { return IsWindows ? Native.GetWindowLong(hWnd, index) : 0; }
        public static IntPtr LoadCursorFromFile(string fileName) { return IsWindows ? Native.LoadCursorFromFile(fileName) : IntPtr.Zero; }
        public static bool MoveWindow(IntPtr hWnd, int x, int y, int width, int height, bool repaint) { return IsWindows && Native.MoveWindow(hWnd, x, y, width, height, repaint); }
        public static bool ScreenToClient(IntPtr hWnd, ref POINT point) { return IsWindows && Native.ScreenToClient(hWnd, ref point); }
        public static uint SendMessage(IntPtr hWnd, uint msg, int wParam, StringBuilder lParam) { return IsWindows ? Native.SendMessage(hWnd, msg, wParam, lParam) : 0; }
    }
}

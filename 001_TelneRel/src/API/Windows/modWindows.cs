using System;
using System.Collections.Generic;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using TelneRel.API.Structures;

namespace TelneRel.API.Windows
{
    /// <summary>
    /// Windows window and GDI calls for layered windows. Off Windows there is no GDI: memory
    /// device contexts are only kept track of, so that UpdateLayeredWindow can show the bitmap
    /// selected into one as the form's background, at the given place and size; the other calls
    /// do nothing and answer "failed" (IntPtr.Zero, 0 or false).
    /// </summary>
    public static class modWindows
    {
        private static bool IsWindows { get { return API.IsWindows; } }

        private static class Native
        {
            [DllImport("user32.dll")] public static extern IntPtr GetDC(IntPtr hWnd);
            [DllImport("user32.dll")] public static extern IntPtr GetWindowDC(IntPtr hWnd);
            [DllImport("user32.dll")] public static extern int ReleaseDC(IntPtr hWnd, IntPtr hDC);
            [DllImport("gdi32.dll")] public static extern IntPtr CreateCompatibleDC(IntPtr hDC);
            [DllImport("gdi32.dll")] public static extern bool DeleteDC(IntPtr hDC);
            [DllImport("gdi32.dll")] public static extern bool DeleteObject(IntPtr hObject);
            [DllImport("gdi32.dll")] public static extern IntPtr SelectObject(IntPtr hDC, IntPtr hObject);
            [DllImport("user32.dll", CharSet = CharSet.Unicode)] public static extern bool SetWindowText(IntPtr hWnd, string text);
            [DllImport("user32.dll")] public static extern int SetWindowLong(IntPtr hWnd, int index, int value);
            [DllImport("user32.dll")] public static extern bool SetWindowPos(IntPtr hWnd, IntPtr after, int x, int y, int cx, int cy, uint flags);
            [DllImport("user32.dll")] public static extern bool UpdateLayeredWindow(IntPtr hWnd, IntPtr hdcDst, ref PointStruct pptDst, ref SizeStruct psize, IntPtr hdcSrc, ref PointStruct pprSrc, int crKey, ref BlendFunctionStruct pblend, int dwFlags);
        }

        public static IntPtr GetDC(IntPtr hWnd) { return IsWindows ? Native.GetDC(hWnd) : IntPtr.Zero; }
        public static IntPtr GetWindowDC(IntPtr hWnd) { return IsWindows ? Native.GetWindowDC(hWnd) : IntPtr.Zero; }
        public static IntPtr ReleaseDC(IntPtr hWnd, IntPtr hDC) { return IsWindows ? (IntPtr)Native.ReleaseDC(hWnd, hDC) : IntPtr.Zero; }
        // Off Windows: the object selected into each memory device context.
        private static readonly Dictionary<IntPtr, IntPtr> selected = new Dictionary<IntPtr, IntPtr>();
        private static int lastDC;

        public static IntPtr CreateCompatibleDC(IntPtr hDC)
        {
            if (IsWindows) return Native.CreateCompatibleDC(hDC);
            lock (selected)
            {
                IntPtr dc = new IntPtr(++lastDC);
                selected[dc] = IntPtr.Zero;
                return dc;
            }
        }

        public static bool DeleteDC(IntPtr hDC)
        {
            if (IsWindows) return Native.DeleteDC(hDC);
            lock (selected) return selected.Remove(hDC);
        }

        public static bool DeleteObject(IntPtr hObject) { return IsWindows && Native.DeleteObject(hObject); }

        public static IntPtr SelectObject(IntPtr hDC, IntPtr hObject)
        {
            if (IsWindows) return Native.SelectObject(hDC, hObject);
            lock (selected)
            {
                IntPtr old;
                if (!selected.TryGetValue(hDC, out old)) return IntPtr.Zero;
                selected[hDC] = hObject;
                return old;
            }
        }
        public static bool SetText(IntPtr hWnd, string text) { return IsWindows && Native.SetWindowText(hWnd, text); }
        public static int SetWindowLong(IntPtr hWnd, int index, int value) { return IsWindows ? Native.SetWindowLong(hWnd, index, value) : 0; }
        public static bool SetWindowPos(IntPtr hWnd, IntPtr after, int x, int y, int cx, int cy, uint flags) { return IsWindows && Native.SetWindowPos(hWnd, after, x, y, cx, cy, flags); }

        public static bool UpdateLayeredWindow(IntPtr hWnd, IntPtr hdcDst, ref PointStruct pptDst, ref SizeStruct psize, IntPtr hdcSrc, ref PointStruct pprSrc, int crKey, ref BlendFunctionStruct pblend, int dwFlags)
        {
            if (IsWindows) return Native.UpdateLayeredWindow(hWnd, hdcDst, ref pptDst, ref psize, hdcSrc, ref pprSrc, crKey, ref pblend, dwFlags);
            IntPtr hBitmap;
            Control window = Control.FromHandle(hWnd);
            lock (selected)
                if (window == null || !selected.TryGetValue(hdcSrc, out hBitmap) || hBitmap == IntPtr.Zero) return false;
            Image image = Image.FromHbitmap(hBitmap);
            Rectangle bounds = new Rectangle(pptDst.X, pptDst.Y, psize.X, psize.Y);
            MethodInvoker show = () =>
            {
                Image old = window.BackgroundImage;
                window.Bounds = bounds;
                window.BackgroundImage = image;
                if (old != null) old.Dispose();
            };
            if (window.InvokeRequired) window.BeginInvoke(show);
            else show();
            return true;
        }
    }

    /// <summary>Window extended styles and the index that SetWindowLong writes them at.</summary>
    public static class CustomWindowStyles
    {
        public const int GWL_EXSTYLE = -20;
        public const int WS_EX_LAYERED = 0x00080000;
        public const int WS_EX_TRANSPARENT = 0x00000020;
    }

    /// <summary>Flags of UpdateLayeredWindow.</summary>
    public static class CustomLayeredWindowFlags
    {
        public const int ULW_ALPHA = 0x00000002;
    }
}

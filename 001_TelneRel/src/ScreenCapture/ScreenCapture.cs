using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace TelneRel.ScreenCapture
{
    /// <summary>
    /// Pictures of what the screen shows: a window (a control of this program) or an area of the
    /// screen, copied from the screen itself.
    /// </summary>
    public static class ScreenCapture
    {
        /// <summary>The control's window as it is on screen; null when the handle is no control of this program.</summary>
        public static Image CaptureWindow(IntPtr handle)
        {
            Control control = Control.FromHandle(handle);
            if (control == null) return null;
            return Capture(control.RectangleToScreen(control.ClientRectangle));
        }

        /// <summary>The control's window scaled by the factor (0 or less: its own size).</summary>
        public static Image CaptureWindow(IntPtr handle, float scale)
        {
            Image full = CaptureWindow(handle);
            if (full == null || scale <= 0f || scale == 1f) return full;
            Bitmap scaled = new Bitmap(Math.Max(1, (int)(full.Width * scale)), Math.Max(1, (int)(full.Height * scale)));
            scaled.SetResolution(full.HorizontalResolution, full.VerticalResolution);
            using (Graphics g = Graphics.FromImage(scaled))
            {
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.DrawImage(full, new Rectangle(Point.Empty, scaled.Size));
            }
            full.Dispose();
            return scaled;
        }

        /// <summary>The screen of that device name, or all the screens for an empty name.</summary>
        public static Bitmap CaptureArea(string screenName)
        {
            Rectangle r = SystemInformation.VirtualScreen;
            foreach (Screen s in Screen.AllScreens)
                if (!string.IsNullOrEmpty(screenName) && s.DeviceName == screenName) r = s.Bounds;
            return Capture(r);
        }

        private static Bitmap Capture(Rectangle r)
        {
            Bitmap bmp = new Bitmap(Math.Max(1, r.Width), Math.Max(1, r.Height));
            // A screen copy carries the screen's resolution (under Mono a new Bitmap reports 0 dpi).
            using (Graphics screen = Graphics.FromHwnd(IntPtr.Zero)) bmp.SetResolution(screen.DpiX, screen.DpiY);
            using (Graphics g = Graphics.FromImage(bmp))
                g.CopyFromScreen(r.Location, Point.Empty, bmp.Size);
            return bmp;
        }
    }
}

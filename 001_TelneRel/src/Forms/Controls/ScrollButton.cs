using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Forms.Controls
{
    /// <summary>
    /// A small rounded button showing a plus or a minus. Held down, it repeats its Click every
    /// EventFireRate milliseconds.
    /// </summary>
    public class ScrollButton : KryptonButton
    {
        public enum ButtonStyles { Plus, Minus }

        private readonly Timer repeat = new Timer();

        public ScrollButton()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.SupportsTransparentBackColor, true);
            repeat.Tick += (s, e) => OnClick(EventArgs.Empty);
        }

        public new ButtonStyles ButtonStyle { get; set; }
        public int EventFireRate { get; set; } = 100;
        public int Rounding { get; set; }
        public PaletteBackStyle VisualLook { get; set; } = PaletteBackStyle.ButtonStandalone;

        protected override void OnMouseDown(MouseEventArgs mevent)
        {
            base.OnMouseDown(mevent);
            if (mevent.Button != MouseButtons.Left || EventFireRate <= 0) return;
            repeat.Interval = EventFireRate;
            repeat.Start();
        }

        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            repeat.Stop();
            base.OnMouseUp(mevent);
        }

        protected override void OnPaint(PaintEventArgs pevent)
        {
            Graphics g = pevent.Graphics;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            Rectangle r = new Rectangle(0, 0, Width - 1, Height - 1);
            int d = Math.Max(1, Math.Min(Rounding, Math.Min(r.Width, r.Height)));
            using (GraphicsPath path = new GraphicsPath())
            {
                path.AddArc(r.X, r.Y, d, d, 180, 90);
                path.AddArc(r.Right - d, r.Y, d, d, 270, 90);
                path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90);
                path.AddArc(r.X, r.Bottom - d, d, d, 90, 90);
                path.CloseFigure();
                PaletteState state = !Enabled ? PaletteState.Disabled : repeat.Enabled ? PaletteState.Pressed : PaletteState.Normal;
                using (Brush b = new SolidBrush(KryptonManager.CurrentGlobalPalette.GetBackColor1(VisualLook, state))) g.FillPath(b, path);
                g.DrawPath(SystemPens.ControlDark, path);
            }
            int m = Math.Max(3, Math.Min(Width, Height) / 4);
            using (Pen pen = new Pen(ForeColor, 2))
            {
                g.DrawLine(pen, m, Height / 2, Width - m - 1, Height / 2);
                if (ButtonStyle == ButtonStyles.Plus) g.DrawLine(pen, Width / 2, m, Width / 2, Height - m - 1);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) repeat.Dispose();
            base.Dispose(disposing);
        }
    }
}

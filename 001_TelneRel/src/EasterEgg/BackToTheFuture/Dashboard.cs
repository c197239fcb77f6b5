using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.BackToTheFuture
{
    #region OdometerPanel

    /// <summary>
    /// The speed readout: MPH with one decimal in red digits on black.
    /// </summary>
    class OdometerPanel : Panel
    {
        decimal mph = 0;

        public decimal MPH
        {
            get { return mph; }
            set
            {
                if (mph == value) return;
                mph = value;
                this.Invalidate();
            }
        }

        public OdometerPanel()
        {
            DoubleBuffered = true;
            BackColor = Color.Black;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
            using (Font fb = new Font("Arial", 7.0f, FontStyle.Bold))
            using (StringFormat sf = new StringFormat())
            {
                sf.Alignment = StringAlignment.Far;
                sf.LineAlignment = StringAlignment.Center;
                Rectangle digits = new Rectangle(0, 0, Width - 22, Height);
                e.Graphics.DrawString(mph.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture), Font, Brushes.Red, digits, sf);
                sf.Alignment = StringAlignment.Near;
                e.Graphics.DrawString("MPH", fb, Brushes.Red, new Rectangle(Width - 22, 0, 22, Height), sf);
            }
        }
    }
    #endregion

    #region FluxCapacitor

    /// <summary>
    /// The flux capacitor: three arms in a Y whose lights run towards the centre, faster as Speed
    /// goes from 1 to 9.
    /// </summary>
    class FluxCapacitor : Panel
    {
        int speed = 1;
        int phase = 0;
        Timer timer = new Timer();

        public int Speed
        {
            get { return speed; }
            set
            {
                if (speed == value) return;
                speed = Math.Max(1, Math.Min(9, value));
                timer.Interval = 500 / speed;
            }
        }

        public FluxCapacitor()
        {
            DoubleBuffered = true;
            BackColor = Color.DimGray;
            timer.Interval = 500;
            timer.Tick += (s, e) => { phase = (phase + 1) % 5; Invalidate(); };
            timer.Start();
        }

        protected override void Dispose(bool disposing)
        {
            timer.Dispose();
            base.Dispose(disposing);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            g.SmoothingMode = SmoothingMode.HighQuality;
            PointF centre = new PointF(Width / 2f, Height * 0.55f);
            PointF[] ends = { new PointF(Width * 0.15f, Height * 0.1f), new PointF(Width * 0.85f, Height * 0.1f), new PointF(Width / 2f, Height * 0.95f) };
            using (Pen arm = new Pen(Color.Black, 8))
                foreach (PointF end in ends) g.DrawLine(arm, end, centre);
            // Five lamps on each arm; the lit one moves one step towards the centre each tick.
            foreach (PointF end in ends)
                for (int i = 0; i < 5; i++)
                {
                    float t = (i + 0.5f) / 5f;
                    PointF p = new PointF(end.X + (centre.X - end.X) * t, end.Y + (centre.Y - end.Y) * t);
                    g.FillEllipse(i == phase ? Brushes.White : Brushes.Goldenrod, p.X - 4, p.Y - 4, 8, 8);
                }
            g.FillEllipse(Brushes.LightYellow, centre.X - 7, centre.Y - 7, 14, 14);
        }
    }
    #endregion
}

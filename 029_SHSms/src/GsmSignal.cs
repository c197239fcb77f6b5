/*
 * Draws a signal-strength indicator as a row of bars whose heights step up evenly, coloured active
 * up to a count and inactive after it. GsmSignal is a Windows Forms control that holds one
 * SignalStrength, forwards its five appearance properties to it and repaints after each change.
 * SignalStrength keeps the settings and draws into the Graphics handed to OnPaint. SignalDirection
 * picks a transform that decides which edge the bars stand on and which way they grow.
 */
namespace SHSms
{
    public class GsmSignal : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Each property forwards to bars. The null branches return the same defaults the
        /// SignalStrength constructor sets, and the setters call Invalidate so the next paint shows
        /// the change.
        /// </summary>
        public SignalDirection BarsDirection
        {
            get
            {
                if (bars == null) return SignalDirection.LeftRight;
                return bars.BarsDirection;
            }
            set
            {
                if (bars == null) return;
                bars.BarsDirection = value;
                Invalidate();
            }
        }

        public uint TotalBars
        {
            get
            {
                if (bars == null) return 5;
                return bars.TotalBars;
            }
            set
            {
                if (bars == null) return;
                bars.TotalBars = value;
                Invalidate();
            }
        }

        public uint ActiveBars
        {
            get
            {
                if (bars == null) return 0;
                return bars.ActiveBars;
            }
            set
            {
                if (bars == null) return;
                bars.ActiveBars = value;
                Invalidate();
            }
        }

        public System.Drawing.Color InactiveColorBars
        {
            get
            {
                if (bars == null) return System.Drawing.Color.Gray;
                return bars.InactiveColorBars;
            }
            set
            {
                if (bars == null) return;
                bars.InactiveColorBars = value;
                Invalidate();
            }
        }

        public System.Drawing.Color ActiveColorBars
        {
            get
            {
                if (bars == null) return System.Drawing.Color.Lime;
                return bars.ActiveColorBars;
            }
            set
            {
                if (bars == null) return;
                bars.ActiveColorBars = value;
                Invalidate();
            }
        }

        private SignalStrength bars = null;

        public GsmSignal()
            : base()
        {
            // Transparency support must be enabled before BackColor is set to Transparent, or
            // Windows Forms rejects the colour. Double buffering with all painting in WM_PAINT
            // avoids flicker, ResizeRedraw repaints on every size change, and Selectable false
            // keeps the control from taking focus.
            this.SetStyle(System.Windows.Forms.ControlStyles.SupportsTransparentBackColor, true);
            this.SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(System.Windows.Forms.ControlStyles.OptimizedDoubleBuffer, true);
            this.SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, true);
            this.SetStyle(System.Windows.Forms.ControlStyles.Selectable, false);
            this.BackColor = System.Drawing.Color.Transparent;
            // Created once here and never replaced, so OnPaint calls it without a null check.
            this.bars = new SignalStrength();
        }

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            bars.Draw(e.Graphics, this.Bounds);
        }
    }

    public class SignalStrength
    {
        public SignalDirection BarsDirection
        {
            get;
            set;
        }
        public uint TotalBars
        {
            get;
            set;
        }
        public uint ActiveBars
        {
            get;
            set;
        }
        public System.Drawing.Color InactiveColorBars
        {
            get;
            set;
        }
        public System.Drawing.Color ActiveColorBars
        {
            get;
            set;
        }

        public SignalStrength()
        {
            BarsDirection = SignalDirection.LeftRight;
            TotalBars = 5;
            ActiveBars = 0;
            InactiveColorBars = System.Drawing.Color.Gray;
            ActiveColorBars = System.Drawing.Color.Lime;
        }

        /// <summary>
        /// Does nothing for a null Graphics, an empty area or zero bars. The graphics state is
        /// saved before the transform and restored afterwards, so the caller's Graphics is left as
        /// it was. Any exception while drawing is ignored.
        /// </summary>
        public void Draw(System.Drawing.Graphics g, System.Drawing.Rectangle area)
        {
            if (g == null) return;

            if (area.IsEmpty) return;

            if (TotalBars == 0) return;

            uint total = TotalBars;
            uint onbars = ActiveBars;

            // Clamps the active count, so ActiveBars of 7 with 5 total bars draws all 5 bars
            // active.
            if (onbars > total) onbars = total;

            System.Drawing.Drawing2D.GraphicsState gr = g.Save();

            try
            {
                System.Drawing.Drawing2D.Matrix myMatrix = null;
                switch (BarsDirection)
                {
                    case SignalDirection.LeftRight:
                        // Mirroring about x = Width/2 and then turning 180 degrees about the
                        // centre leaves x unchanged and flips y. The bars therefore stand on the
                        // bottom edge and grow left to right.
                        myMatrix = new System.Drawing.Drawing2D.Matrix(-1, 0, 0, 1, area.Width, 0);
                        myMatrix.RotateAt(180, new System.Drawing.Point(area.Width / 2, area.Height / 2));
                        break;

                    case SignalDirection.TopBottom:
                        // With the identity matrix the bars hang from the top edge, with the
                        // tallest at the right. BottomTop uses the same matrix.
                        myMatrix = new System.Drawing.Drawing2D.Matrix();
                        break;

                    case SignalDirection.RightLeft:
                        myMatrix = new System.Drawing.Drawing2D.Matrix();
                        // A 180-degree turn about the centre flips both axes, so the bars stand on
                        // the bottom edge with the tallest at the left.
                        myMatrix.RotateAt(180, new System.Drawing.Point(area.Width / 2, area.Height / 2));
                        break;

                    case SignalDirection.BottomTop:
                        myMatrix = new System.Drawing.Drawing2D.Matrix();
                        break;
                }

                g.MultiplyTransform(myMatrix);
                // The product is stored in the Graphics transform, so the matrix can be disposed
                // immediately.
                myMatrix.Dispose();
                myMatrix = null;

                // Each bar gets an equal share of the width, and bar i is (i + 1) height steps
                // tall. For a 50 by 30 area and 5 bars, the width is 10 and the step is 6. Bar 0
                // is at x 1, 9 wide and 6 tall, and bar 4 is at x 41 and 30 tall.
                int barwidth = (int)(area.Width / (long)total);
                int barheight = (int)(area.Height / (long)total);

                for (int i = 0; i < (long)total; i++)
                {
                    // The +1 offset and -1 width leave a one-pixel gap before each bar.
                    System.Drawing.Rectangle irc = new System.Drawing.Rectangle(barwidth * i + 1, 0, barwidth - 1, barheight + barheight * i);
                    System.Drawing.Color mycolor = this.InactiveColorBars;
                    // The first onbars bars, counted from the shortest, take the active colour.
                    if (i < (long)onbars)
                        mycolor = this.ActiveColorBars;

                    using (System.Drawing.SolidBrush irb = new System.Drawing.SolidBrush(mycolor))
                    {
                        g.FillRectangle(irb, irc);
                    }
                }
            }
            catch { }
            g.Restore(gr);
        }
    }

    /// <summary>The side the shortest bar stands on, and the way the bars grow.</summary>
    public enum SignalDirection
    {
        LeftRight,
        TopBottom,
        RightLeft,
        BottomTop
    }
}

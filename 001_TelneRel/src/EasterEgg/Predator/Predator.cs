/*
 * Sets up the same full-size overlay as the Pong egg, except that the capture is converted by
 * ImageHelper before being shown and Initialize returns whether that conversion succeeded. The
 * overlay box hides the cursor while the mouse is over it and draws a red three-part shape at the
 * pointer instead. A click or a space-key release starts a timer that scales the shape down from
 * 30 times its size to normal size. The step field carries that scale: it is shared by the timer,
 * which lowers it, by mouse moves, which only move the shape while step is 0, and by the painting
 * code, which reads it.
 */
namespace TelneRel.EasterEgg.Predator {
    using System;
    using System.Drawing;
    using System.Drawing.Drawing2D;
    using System.Linq;
    using System.Text;
    using System.Windows.Forms;
    using TelneRel;                                // ImageHelper
    using TelneRel.ScreenCapture;                  // ScreenCapture

    /// <summary>
    /// Predator EasterEgg
    /// </summary>
    class Predator : IEasterEgg, IDisposable {

        /// <summary>
        /// OnRefreshRequest
        /// </summary>
        public event RefreshRequest OnRefreshRequest;

        /// <summary>
        /// Easter egg key
        /// </summary>
        public string Key {
            get { return key; }
        }
        private string key = "987";

        /// <summary>
        /// easter egg image
        /// </summary>
        private PredatorPictureBox picEasterEgg;

        /// <summary>
        /// Constructor
        /// </summary>
        public Predator() {
            ;
        }

        /// <summary>
        /// Predator EasterEgg initialization
        /// </summary>
        /// <param name="form">form</param>
        /// <returns>true - success; false - fail</returns>
        public bool Initialize(Form form) {
            bool ret = false;
            Control ctl;

            if (null == form) { return ret; }
            if (null == (form.Controls))   { return ret; }
            if (1 != (form.Controls.Count)) { return ret; }
            ctl = form.Controls[0];
            if (null == ctl)                { return ret; }
            if (null == (ctl.Controls))     { return ret; }

            foreach (Control c in ctl.Controls) { c.Visible = false; }
            picEasterEgg = new PredatorPictureBox();
            picEasterEgg.BackColor = Color.Transparent;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new Size(ctl.Width, ctl.Height);
            picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;
            ctl.Controls.Add((Control)picEasterEgg);

            form.KeyPreview = true;
            // Only key releases are forwarded, and only Space has any effect in KeyPressedUp.
            form.KeyUp += new KeyEventHandler((s, e) => { if (picEasterEgg != null) picEasterEgg.KeyPressedUp(e); });

            // If the capture is null or the conversion throws, this returns false even though the
            // children are already hidden and the overlay is already added.
            ret = picEasterEgg.FillImage(ScreenCapture.CaptureWindow(ctl.Handle));
            return ret;
        }

        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose() {
            if (null == picEasterEgg) { return; }
            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
    }

    class PredatorPictureBox : PictureBox {

        /// <summary>
        /// Created in the constructor and set back to null by DeInitTimer; every method that uses
        /// it checks for null first.
        /// </summary>
        private Timer tmrPointer;
        /// <summary>
        /// Scale factor for the drawn shape: 0 means idle at unit size, and 30 down to 3 is the
        /// zoom animation.
        /// </summary>
        private int step = 0;
        private Point location = Point.Empty;
        /// <summary>
        /// True only while the mouse is inside the box; DrawPredator draws nothing when it is
        /// false.
        /// </summary>
        private bool enter = false;

        /// <summary>
        /// Constructor
        /// </summary>
        public PredatorPictureBox() {
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            this.UpdateStyles();
            InitTimer();
        }

        public void KeyPressedUp(KeyEventArgs e) {
            if (e.KeyCode == Keys.Space) { Zoom(); }
        }

        public bool FillImage(Image bmp) {
            if (null == bmp) { return false; }
            try {
                this.Image = (Image)ImageHelper.Convert((Bitmap)bmp);
            }
            catch {
                return false;
            }
            return true;
        }

        /// <summary>
        /// OnMouseEnter
        /// </summary>
        protected override void OnMouseEnter(EventArgs e) {
            // The cursor is hidden so that the red shape stands in for it while the pointer is
            // over the box.
            Cursor.Hide();
            enter = true;
            base.OnMouseEnter(e);
            this.Focus();
            this.Invalidate();
        }

        /// <summary>
        /// OnMouseLeave
        /// </summary>
        protected override void OnMouseLeave(EventArgs e) {
            Cursor.Show();
            enter = false;
            base.OnMouseLeave(e);
            this.Invalidate();
        }

        /// <summary>
        /// OnMouseMove
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e) {
            // During an animation step is non-zero, so the shape stays centred where the zoom
            // began rather than following the mouse.
            if (0 == step) { location = e.Location; }
            base.OnMouseMove(e);
            this.Invalidate();
        }

        /// <summary>
        /// OnMouseClick
        /// </summary>
        protected override void OnMouseClick(MouseEventArgs e) {
            base.OnMouseClick(e);
            // Location is updated even while an animation is running, so a click mid-zoom moves
            // the shape's centre without restarting the countdown.
            location = e.Location;
            Zoom();
        }

        /// <summary>
        /// OnPaint
        /// </summary>
        protected override void OnPaint(PaintEventArgs pe) {
            base.OnPaint(pe);
            // The anti-alias modes are set inside a saved state and restored afterwards, so later
            // users of the same Graphics see the original settings.
            GraphicsState state = pe.Graphics.Save();
            pe.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            pe.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            DrawPredator(pe.Graphics);
            pe.Graphics.Restore(state);
        }

        /// <summary>
        /// Dispose
        /// </summary>
        protected override void Dispose(bool disposing) {
            // The timer is stopped and disposed whatever the disposing flag is, before the base
            // class disposes.
            DeInitTimer();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the tmrPointer timer
        /// </summary>
        private void InitTimer() {
            if (null != tmrPointer) { DeInitTimer(); }
            tmrPointer = new Timer();
            tmrPointer.Tick += new System.EventHandler(TmrPointer_Tick);
            // A Windows Forms timer starts disabled and raises Tick on the UI thread; StartTimer
            // enables it.
            tmrPointer.Interval = 150;
        }

        /// <summary>
        /// Executes when tmrPointer timer ticks
        /// </summary>
        private void TmrPointer_Tick(object sender, EventArgs e) {
            // Worked trace: starting from 30, the ticks give 27, 24, … 3, then 0, which stops the
            // timer. That is 10 ticks, about 1.5 s at 150 ms each.
            step -= 3;
            if (0 < step) {
                ;
            } else {
                StopTimer();
            }
            this.Invalidate();
        }

        private void StartTimer() {
            if (null == tmrPointer) { return; }
            // Each animation starts from 30 times the idle size.
            step = 30;
            tmrPointer.Enabled = true;
        }

        private void StopTimer() {
            if (null == tmrPointer) { return; }
            // Resetting step to 0 returns the shape to unit size and lets mouse moves update its
            // position again.
            step = 0;
            tmrPointer.Enabled = false;
        }

        private void DeInitTimer() {
            if (null == tmrPointer) { return; }
            StopTimer();
            // Removing the handler with a new delegate instance works because delegates with the
            // same target and method compare equal.
            tmrPointer.Tick -= new System.EventHandler(TmrPointer_Tick);
            tmrPointer.Dispose();
            tmrPointer = null;
        }

        private void Zoom() {
            if (null == tmrPointer) { return; }
            // While the timer runs, further clicks or key releases are ignored, so the countdown
            // is not restarted.
            if (!(tmrPointer.Enabled)) { StartTimer(); }
        }

        /// <summary>
        /// Draws two quadrilaterals mirrored about the pointer's x and a band below them, with
        /// every offset multiplied by step. For example, with step 30 the outer left corner lies at
        /// x-540, y+450, and at step 3 it lies at x-54, y+45.
        /// </summary>
        private void DrawPredator(Graphics g) {
            int x, y;
            PointF[] points = new PointF[4];

            if (null == g) { return; }
            if (!(enter)) { return; }

            x = location.X;
            y = location.Y;
            // Step 0 uses the plain offsets, which give the same shape as step 1.
            if (0 == step) {
                try {
                    points[0] = new PointF(x - 18, y + 15);
                    points[1] = new PointF(x - 9, y + 7);
                    points[2] = new PointF(x - 1, y - 11);
                    points[3] = new PointF(x - 1, y - 17);
                    g.FillPolygon(Brushes.Red, points);

                    points[0] = new PointF(x + 18, y + 15);
                    points[1] = new PointF(x + 9, y + 7);
                    points[2] = new PointF(x + 1, y - 11);
                    points[3] = new PointF(x + 1, y - 17);
                    g.FillPolygon(Brushes.Red, points);

                    points[0] = new PointF(x - 15, y + 14);
                    points[1] = new PointF(x - 9, y + 9);
                    points[2] = new PointF(x + 9, y + 9);
                    points[3] = new PointF(x + 15, y + 14);
                    g.FillPolygon(Brushes.Red, points);
                }
                catch {
                    // An exception from any polygon is swallowed, and the polygons not yet drawn
                    // are skipped for that paint.
                    ;
                }
            }
            else {
                try {
                    points[0] = new PointF(x - 18 * step, y + 15 * step);
                    points[1] = new PointF(x - 9  * step, y + 7  * step);
                    points[2] = new PointF(x - 1  * step, y - 11 * step);
                    points[3] = new PointF(x - 1  * step, y - 17 * step);
                    g.FillPolygon(Brushes.Red, points);

                    points[0] = new PointF(x + 18 * step, y + 15 * step);
                    points[1] = new PointF(x + 9  * step, y + 7  * step);
                    points[2] = new PointF(x + 1  * step, y - 11 * step);
                    points[3] = new PointF(x + 1  * step, y - 17 * step);
                    g.FillPolygon(Brushes.Red, points);

                    points[0] = new PointF(x - 15 * step, y + 14 * step);
                    points[1] = new PointF(x - 9  * step, y + 9  * step);
                    points[2] = new PointF(x + 9  * step, y + 9  * step);
                    points[3] = new PointF(x + 15 * step, y + 14 * step);
                    g.FillPolygon(Brushes.Red, points);
                }
                catch {
                    ;
                }
            }
        }
    }
}

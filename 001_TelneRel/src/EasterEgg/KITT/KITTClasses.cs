/*
 * Draws a dashboard-style panel on a black control: a segmented level meter in the centre, three
 * toggle panels beneath it, and two columns of labelled buttons on either side. A WinForms timer
 * advances a KITTManager on each tick, turns its left and right levels into decibels, and stores
 * the louder one in a Vu model whose range is -32..0. ResizeControl recomputes every layout
 * rectangle from the control size and rebuilds the brick list from the meter's current value.
 * OnPaint only draws from those rectangles and that list, so a new value appears only after
 * ResizeControl has run. Mouse movement sets a hover state and clicks toggle a selected mode.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.KITT
{
    #region KITTPictureBox
    /// <summary>
    /// Keeps layout rectangles, the brick list and the hover/selection state in fields that
    /// ResizeControl, the mouse handlers and OnPaint share; all of them run on the UI thread,
    /// including the timer ticks.
    /// </summary>
    internal class KITTPictureBox : PictureBox
    {
        #region enums
        /// <summary>
        /// none (-1) means no panel is hovered or selected, and the other three match the three
        /// panels below the meter.
        /// </summary>
        private enum cruiseMode
        {
            none = -1,
            auto,
            normal,
            pursuit
        }
        #endregion
        #region members
        /// <summary>
        /// Alpha for unlit bricks and for unselected, unhovered panels; it is also the lower clamp
        /// for lit-brick alpha.
        /// </summary>
        private const int inactiveAlpha = 16;
        private KITTManager manager;
        /// <summary>
        /// Interval comes from the manager's SampleTime, and ticks stop once the manager reports
        /// Stopped.
        /// </summary>
        private System.Windows.Forms.Timer tmr;
        private Vu meter = new Vu();
        private SizeF brickSize = SizeF.Empty;
        /// <summary>
        /// Replaced with a new list on every ResizeControl call; DrawBricks paints whatever it
        /// holds.
        /// </summary>
        private List<RectColor> fBricks = new List<RectColor>();

        /// <summary>
        /// All are Empty until ResizeControl first runs. DrawSingleButton skips empty areas, and
        /// Contains on an empty area never matches a click.
        /// </summary>
        private RectangleF meterArea = RectangleF.Empty,
               autoCruiseArea = RectangleF.Empty,
               normalCruiseArea = RectangleF.Empty,
               pursuitArea = RectangleF.Empty,
               air = RectangleF.Empty,
               oil = RectangleF.Empty,
               s1 = RectangleF.Empty,
               s2 = RectangleF.Empty,
               p1 = RectangleF.Empty,
               p2 = RectangleF.Empty,
               p3 = RectangleF.Empty,
               p4 = RectangleF.Empty;
        /// <summary>
        /// mode is the panel toggled by clicking; hover is the panel under the mouse. A panel is
        /// drawn at full colour when either one names it.
        /// </summary>
        private cruiseMode mode = cruiseMode.none, hover = cruiseMode.none;
        #endregion

        #region constructors
        public KITTPictureBox()
        {
            DoubleBuffered = true;
            manager = new KITTManager(0.05);
            BackColor = Color.Black;
            // When the requested family is not installed, the Font constructor substitutes a
            // default family; the check below detects that by comparing against the generic
            // families and falls back to a second face.
            Font = new Font("HelveticaNeueLT Std", 11f, FontStyle.Bold, GraphicsUnit.Pixel);
            if (Font.FontFamily.Name == FontFamily.GenericSansSerif.Name || Font.FontFamily.Name == FontFamily.GenericSerif.Name || Font.FontFamily.Name == FontFamily.GenericMonospace.Name)
                Font = new Font("Arial Black", 9f, FontStyle.Regular, GraphicsUnit.Pixel);
            meter = new Vu();
            meter.Bricks = 16;
            meter.BackColor = Color.Black;
            meter.ForeColor = Color.Red;
            // Vu's Minimum and Maximum setters each clamp against the other's current value.
            // Starting from the defaults 0..100, setting -32 and then 0 gives the range -32..0,
            // and Value -32 starts the meter empty.
            meter.Minimum = -32;
            meter.Maximum = 0;
            meter.Value = -32;
            brickSize = SizeF.Empty;
            fBricks = new List<RectColor>();
        }
        #endregion

        #region overrides
        /// <summary>
        /// The first layout pass and the start of the manager and timer both happen here, once a
        /// window handle exists.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            ResizeControl();
            PlayManager();
            Invalidate();
        }

        /// <summary>
        /// Draws only; it reads the rectangles and bricks already computed by ResizeControl and
        /// changes no state.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (meter == null)
                return;
            var g = e.Graphics;
            // The Graphics state is saved so the quality settings below can be undone in the
            // finally block, even if drawing throws.
            var gState = g.Save();
            try
            {
                g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;
                g.InterpolationMode = InterpolationMode.HighQualityBilinear;
                g.CompositingQuality = CompositingQuality.HighQuality;
                g.PixelOffsetMode = PixelOffsetMode.HighQuality;
                g.SmoothingMode = SmoothingMode.AntiAlias;
                // The whole surface is cleared each time, because every element is redrawn on
                // every paint.
                g.Clear(meter.BackColor);
                DrawButtons(ref g);
                DrawCruise(ref g);
                DrawBricks(ref g);
            }
            finally
            {
                if (g != null && gState != null)
                    g.Restore(gState);
            }
            g = null;
            gState = null;
        }

        /// <summary>
        /// A size change moves every area and resizes every brick, so the layout is rebuilt before
        /// repainting.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            ResizeControl();
            Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // The three panels are stacked without overlap, so at most one can match; anywhere
            // else resets hover to none.
            if (autoCruiseArea.Contains(e.Location))
                hover = cruiseMode.auto;
            else if (normalCruiseArea.Contains(e.Location))
                hover = cruiseMode.normal;
            else if (pursuitArea.Contains(e.Location))
                hover = cruiseMode.pursuit;
            else
                hover = cruiseMode.none;

            base.OnMouseMove(e);
            Invalidate();
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            // Clicking the selected panel again clears it to none. A click outside the panels
            // leaves mode unchanged.
            if (autoCruiseArea.Contains(e.Location))
                mode = mode == cruiseMode.auto ? cruiseMode.none : cruiseMode.auto;
            else if (normalCruiseArea.Contains(e.Location))
                mode = mode == cruiseMode.normal ? cruiseMode.none : cruiseMode.normal;
            else if (pursuitArea.Contains(e.Location))
                mode = mode == cruiseMode.pursuit ? cruiseMode.none : cruiseMode.pursuit;

            base.OnMouseClick(e);
            Invalidate();
        }

        /// <summary>
        /// The timer is disabled and unhooked first, so no further tick can reach the manager after
        /// it has been disposed.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            DeInitTimer();
            if (manager != null)
                manager.Dispose();
            base.Dispose(disposing);
        }
        #endregion

        #region private methods

        private void InitTimer()
        {
            tmr = new System.Windows.Forms.Timer();
            // SampleTime is read as seconds and scaled to milliseconds; for example, 0.05 gives an
            // interval of 50.
            tmr.Interval = (int)(manager.SampleTime * 1000);
            tmr.Tick += tmr_tick;
            tmr.Enabled = true;
        }

        private void DeInitTimer()
        {
            if (tmr == null)
                return;
            tmr.Enabled = false;
            tmr.Tick -= tmr_tick;
            tmr = null;
        }

        /// <summary>
        /// Starts the manager and then the tick loop that samples it.
        /// </summary>
        private void PlayManager()
        {
            if (manager == null)
                return;

            manager.Play();
            // Removing any existing timer first means repeated calls leave only one timer with the
            // handler attached.
            DeInitTimer();
            InitTimer();
        }

        private void tmr_tick(object sender, EventArgs e)
        {
            if (manager == null)
                return;
            // The order is: advance the manager, stop the timer if it now reports Stopped, then
            // redraw. The tick that stops the timer still shows the final levels.
            TimerManager();
            CheckManager();
            RefreshManager();
        }

        private void CheckManager()
        {
            if (manager == null)
                return;
            if (tmr == null)
                return;
            if (manager.Stopped)
                tmr.Enabled = false;
        }

        /// <summary>
        /// Exceptions from the manager step are swallowed, so a failing step does not escape the
        /// tick handler and the checks that follow still run.
        /// </summary>
        private void TimerManager()
        {
            if (manager == null)
                return;
            try
            {
                manager.Timer();
            }
            catch
            {
            }
        }

        private void RefreshManager()
        {
            if (manager == null)
                return;

            try
            {
                // Both channels are converted separately, and the louder one (closer to 0 dB)
                // drives the meter.
                var dl = ConvertToDB(manager.VULeft);
                var dr = ConvertToDB(manager.VURight);
                // The cast truncates toward zero, so -30.1 becomes -30. The Value setter then
                // clamps anything under -32 up to -32 and anything above 0 down to 0.
                meter.Value = (int)Math.Max(dl, dr);
                // Called here to rebuild the bricks for the new value, not because the size
                // changed; without it the meter would not move.
                ResizeControl();
                Invalidate();
            }
            catch
            {
            }
        }

        private double ConvertToDB(int sampleValue)
        {
            // Level relative to a full scale of 32768. For example, 32768 gives 0 dB, 16384 gives
            // about -6.02, and 1024 gives about -30.1.
            return 20 * Math.Log10(((double)sampleValue) / 32768);
        }

        private void ResizeControl()
        {
            // The brick sizes below divide by Bricks and by Maximum - Minimum, so zero values stop
            // the layout early and keep the previous rectangles and bricks.
            if (meter == null)
                return;
            if (meter.Bricks <= 0)
                return;
            if (meter.Maximum == meter.Minimum)
                return;
            //define area for meter
            meterArea = new RectangleF((this.Width * 4 / 10), 10, this.Width / 5, this.Height * 2 / 3 - 20);
            // Width and Height are ints, so every expression is truncated before becoming a float.
            // With a 500x450 control, the meter is (200,10,100,280) and the three panels are
            // 100x50 at y = 300, 350 and 400, directly beneath it.
            autoCruiseArea = new RectangleF(this.Width * 4 / 10, this.Height * 2 / 3, this.Width / 5, this.Height / 9);
            normalCruiseArea = new RectangleF(this.Width * 4 / 10, this.Height * 2 / 3 + this.Height / 9, this.Width / 5, this.Height / 9);
            pursuitArea = new RectangleF(this.Width * 4 / 10, this.Height * 2 / 3 + this.Height * 2 / 9, this.Width / 5, this.Height / 9);
            // The eight buttons are W/10 by H/9 and sit in a left column at x = W/5 and a right
            // column at x = W - 3W/10, on rows at 25 + 0, 2, 4 and 6 ninths of the height. At
            // 500x450 that gives x = 100 and 350, and y = 25, 125, 225 and 325.
            air = new RectangleF(this.Width / 5, 25, this.Width / 10, this.Height / 9);
            oil = new RectangleF(this.Width / 5, 25 + this.Height * 2 / 9, this.Width / 10, this.Height / 9);
            s1 = new RectangleF(this.Width - this.Width * 3 / 10, 25, this.Width / 10, this.Height / 9);
            s2 = new RectangleF(this.Width - this.Width * 3 / 10, 25 + this.Height * 2 / 9, this.Width / 10, this.Height / 9);
            p1 = new RectangleF(this.Width / 5, 25 + this.Height * 4 / 9, this.Width / 10, this.Height / 9);
            p2 = new RectangleF(this.Width / 5, 25 + this.Height * 6 / 9, this.Width / 10, this.Height / 9);
            p3 = new RectangleF(this.Width - this.Width * 3 / 10, 25 + this.Height * 4 / 9, this.Width / 10, this.Height / 9);
            p4 = new RectangleF(this.Width - this.Width * 3 / 10, 25 + this.Height * 6 / 9, this.Width / 10, this.Height / 9);

            // lGap starts as a 1-pixel spacing estimate. After each branch, gap holds the brick
            // length along the meter's axis and lGap the spacing between bricks; they are passed
            // to AddBricks as sz and gap.
            float lGap = 1;
            float gap = 0f, brickValue = 0f;
            // The constructor leaves Direction at Vu's default of Vertical, so the vertical branch
            // applies as configured.
            if (meter.Direction == SliderOrientation.Horizontal)
            {
                gap = ((float)(meterArea.Width - meter.Bricks * lGap)) / (meter.Bricks + 1);
                lGap = ((float)(meterArea.Width - gap * meter.Bricks)) / meter.Bricks;
                if (lGap < 1f)
                    lGap = 1f;
                var h = meterArea.Height / 9;
                if (h < 2)
                    h = 2;
                // In the horizontal layout the meter's height is split into three rows, each one
                // third tall minus three margins of h.
                brickSize = new SizeF(gap, ((meterArea.Height / 3) - h * 3f) / 3);
                brickValue = ((float)(Math.Abs(meter.Value - meter.Minimum)) / Math.Abs(meter.Maximum - meter.Minimum)) * (meterArea.Width);
            }
            else if (meter.Direction == SliderOrientation.Vertical)
            {
                // With a 280-pixel-tall meter and 16 bricks: gap = (280 - 16) / 17 ≈ 15.53, then
                // lGap = (280 - 15.53*16) / 16 ≈ 1.97. Each step along the axis is about 17.5
                // pixels.
                gap = ((float)(meterArea.Height - meter.Bricks * lGap)) / (meter.Bricks + 1);
                lGap = ((float)(meterArea.Height - gap * meter.Bricks)) / meter.Bricks;
                if (lGap < 1f)
                    lGap = 1f;
                // w is a side margin of at least 2; three of them are taken from the width before
                // it is split into three brick columns. For example, (100 - 33.3) / 3 ≈ 22.2.
                var w = meterArea.Width / 9;
                if (w < 2)
                    w = 2;
                brickSize = new SizeF(((meterArea.Width - w * 3) / 3), gap);
                // brickValue is how far along the axis the current value reaches. On a 280-pixel
                // meter, -32 gives 0 and -16 gives 0.5 * 280 = 140.
                brickValue = ((float)(Math.Abs(meter.Value - meter.Minimum)) / Math.Abs(meter.Maximum - meter.Minimum)) * (meterArea.Height);
            }

            // Alpha 32 is the ramp step for the outer columns. The three offsets put one brick
            // column near each edge and one in the middle; for a 100-wide meter with 22.2-wide
            // bricks they are 2, 39.9 and 75.8. Only the offsets for the active direction are
            // used.
            AddBricks(brickValue, 32, gap, lGap, new float[] { 2, 1 + meterArea.Width / 2 - brickSize.Width / 2, meterArea.Width - brickSize.Width - 2 }, new float[] { 2, 1 + meterArea.Height / 2 - brickSize.Height / 2, meterArea.Height - brickSize.Height - 2 });
        }

        /// <summary>
        /// For each of the three columns, lays out every brick slot as dim-unlit, ramped-lit or
        /// dim-unlit. The lit run is centred, so it grows outward from the middle of the meter as
        /// the value rises.
        /// </summary>
        private void AddBricks(float pntValue, int alphaGap, float sz, float gap, float[] xGap, float[] yGap)
        {
            fBricks = new List<RectColor>();
            // Mismatched offset arrays leave the list empty, so no bricks are drawn.
            if (xGap == null || yGap == null || xGap.Length != yGap.Length)
                return;
            var bricks = CalculateBricks(pntValue, sz, gap);
            for (int o = 0; o < xGap.Length; o++)
            {
                var alpha = alphaGap;
                // The middle column uses alpha 192 as its ramp step, which makes it brighter at
                // the run's ends than the outer columns.
                if (o != 0 && o != xGap.Length - 1)
                    alpha = 3 << 6;
                // Unlit slots are split around the lit run. With 16 slots and 7 lit, inactive is
                // 9, inf is 4 and sup is 1, so slots 0-3 are dim, 4-11 lit and 12-15 dim. The
                // extra slot from sup keeps the two sides equal. With 0 lit, sup is 0 and the
                // middle loop is empty.
                var inactiveBricks = meter.Bricks - bricks;
                var infInactiveBricks = inactiveBricks / 2;
                var supInactiveBricks = bricks > 0 ? inactiveBricks - infInactiveBricks * 2 : 0;
                for (int i = 0; i < infInactiveBricks; i++)
                {
                    // Slot i starts at i * (brick length + spacing) from the meter's origin, along
                    // x for horizontal and y for vertical.
                    var offset = i * sz + i * gap;
                    var c = Color.FromArgb(inactiveAlpha, meter.ForeColor);
                    var x = meter.Direction == SliderOrientation.Horizontal ? offset : xGap[o];
                    var y = meter.Direction == SliderOrientation.Horizontal ? yGap[o] : offset;
                    fBricks.Add(new RectColor(new RectangleF(x + meterArea.X, y + meterArea.Y, brickSize.Width, brickSize.Height), c));
                }
                for (int i = infInactiveBricks; i < bricks + infInactiveBricks + supInactiveBricks; i++)
                {
                    var offset = i * sz + i * gap;
                    int aGap = byte.MaxValue;
                    // Alpha ramps up over the three slots at each end of the run: α, 2α, 3α, then
                    // 255. Later checks override earlier ones, so in a two-slot run both slots get
                    // 2α.
                    if (i == infInactiveBricks || i == bricks + infInactiveBricks + supInactiveBricks - 1)
                        aGap = alpha;
                    if (i == infInactiveBricks + 1 || i == bricks + infInactiveBricks + supInactiveBricks - 2)
                        aGap = alpha + alpha;
                    if (i == infInactiveBricks + 2 || i == bricks + infInactiveBricks + supInactiveBricks - 3)
                        aGap = alpha + alpha + alpha;
                    // In the outer columns this gives 32, 64, 96, then 255. In the middle column
                    // 384 and 576 are capped, giving 192 and then 255.
                    if (aGap > byte.MaxValue)
                        aGap = byte.MaxValue;
                    else if (aGap < inactiveAlpha)
                        aGap = inactiveAlpha;
                    var c = Color.FromArgb(aGap, meter.ForeColor);
                    var x = meter.Direction == SliderOrientation.Horizontal ? offset : xGap[o];
                    var y = meter.Direction == SliderOrientation.Horizontal ? yGap[o] : offset;
                    fBricks.Add(new RectColor(new RectangleF(x + meterArea.X, y + meterArea.Y, brickSize.Width, brickSize.Height), c));
                }
                for (int i = bricks + infInactiveBricks + supInactiveBricks; i < meter.Bricks; i++)
                {
                    var offset = i * sz + i * gap;
                    var c = Color.FromArgb(inactiveAlpha, meter.ForeColor);
                    var x = meter.Direction == SliderOrientation.Horizontal ? offset : xGap[o];
                    var y = meter.Direction == SliderOrientation.Horizontal ? yGap[o] : offset;
                    fBricks.Add(new RectColor(new RectangleF(x + meterArea.X, y + meterArea.Y, brickSize.Width, brickSize.Height), c));
                }
            }
        }

        /// <summary>
        /// Counts the slots whose start lies more than one brick length before value. With steps of
        /// 17.5 and length 15.53, value 140 gives 8 (slot 7 at 122.5 &lt; 124.47), 280 gives all
        /// 16, and 0 gives 0.
        /// </summary>
        private int CalculateBricks(float value, float sz, float gap)
        {
            int result = 0, length = meter.Bricks;
            for (result = 0; result < length; result++)
            {
                var offset = result * sz + result * gap;
                var isVisible = offset < (value - sz);
                if (!isVisible)
                    break;
            }
            return result <= 0 ? 0 : result;
        }

        /// <summary>
        /// Uses the same slot count as CalculateBricks and spreads twice the remaining alpha over
        /// it in integer division. For alpha 32 and 8 slots: (223 * 2) / 8 = 55. A count of zero
        /// returns 0.
        /// </summary>
        private int CalculateAlpha(float value, int alpha, float sz, float gap)
        {
            int result = 0, length = meter.Bricks;
            for (result = 0; result < length; result++)
            {
                var offset = result * sz + result * gap;
                var isVisible = offset < (value - sz);
                if (!isVisible)
                    break;
            }
            return result <= 0 ? 0 : ((byte.MaxValue - alpha) << 1) / result;
        }

        /// <summary>
        /// Each brick is filled as a rounded rectangle inset 1 pixel on every side, with corner
        /// arcs of diameter 5, in the brick's own colour. Null entries are skipped.
        /// </summary>
        private void DrawBricks(ref Graphics g)
        {
            if (g == null)
                return;
            if (meter == null)
                return;
            if (fBricks == null)
                return;
            const float dim = 2f,
                        radius = 5f;
            var bricks = fBricks.Count;
            for (int i = 0; i < bricks; i++)
            {
                var brick = fBricks[i];
                if (brick == null)
                    continue;
                using (var p = new GraphicsPath())
                {
                    p.AddArc(new RectangleF(brick.Rect.X + dim / 2f, brick.Rect.Y + dim / 2f, radius, radius), 180, 90);
                    p.AddLine(brick.Rect.X + radius / 2f, brick.Rect.Y + dim / 2f, brick.Rect.X + brick.Rect.Width - radius / 2f, brick.Rect.Y + dim / 2f);
                    p.AddArc(new RectangleF(brick.Rect.X + brick.Rect.Width - radius - dim / 2f, brick.Rect.Y + dim / 2f, radius, radius), 270, 90);
                    p.AddLine(brick.Rect.X + brick.Rect.Width - dim / 2f, brick.Rect.Y + radius / 2f, brick.Rect.X + brick.Rect.Width - dim / 2f, brick.Rect.Y + brick.Rect.Height - radius / 2f - dim / 2f);
                    p.AddArc(new RectangleF(brick.Rect.X + brick.Rect.Width - radius - dim / 2f, brick.Rect.Y + brick.Rect.Height - radius - dim / 2f, radius, radius), 0, 90);
                    p.AddLine(brick.Rect.X + brick.Rect.Width - radius / 2f, brick.Rect.Y + brick.Rect.Height - dim / 2f, brick.Rect.X + radius / 2f, brick.Rect.Y + brick.Rect.Height - dim / 2f);
                    p.AddArc(new RectangleF(brick.Rect.X + dim / 2f, brick.Rect.Y + brick.Rect.Height - radius - dim / 2f, radius, radius), 90, 90);
                    p.AddLine(brick.Rect.X + dim / 2f, brick.Rect.Y + brick.Rect.Height - radius / 2f - dim / 2f, brick.Rect.X + dim / 2f, brick.Rect.Y + radius / 2f);
                    using (var brush = new SolidBrush(brick.Color))
                    {
                        g.FillPath(brush, p);
                    }
                }
            }
        }

        /// <summary>
        /// Uses the same rounded outline as the bricks, with a 2-pixel inset and 24-pixel corner
        /// arcs. It is filled with the given colour at alpha 192, and the text is drawn in black,
        /// centred in the area.
        /// </summary>
        private void DrawSingleButton(ref Graphics g, string text, RectangleF area, Color c)
        {
            if (string.IsNullOrEmpty(text))
                return;
            // RectangleF.IsEmpty is true for a zero or negative width or height. This covers the
            // Empty areas before the first layout and very small controls.
            if (area.IsEmpty)
                return;
            const float dim = 4f,
                        radius = 24f;
            var b = new RectColor(area, c);
            using (var p = new GraphicsPath())
            {
                p.AddArc(new RectangleF(b.Rect.X + dim / 2f, b.Rect.Y + dim / 2f, radius, radius), 180, 90);
                p.AddLine(b.Rect.X + radius / 2f, b.Rect.Y + dim / 2f, b.Rect.X + b.Rect.Width - radius / 2f, b.Rect.Y + dim / 2f);
                p.AddArc(new RectangleF(b.Rect.X + b.Rect.Width - radius - dim / 2f, b.Rect.Y + dim / 2f, radius, radius), 270, 90);
                p.AddLine(b.Rect.X + b.Rect.Width - dim / 2f, b.Rect.Y + radius / 2f, b.Rect.X + b.Rect.Width - dim / 2f, b.Rect.Y + b.Rect.Height - radius / 2f - dim / 2f);
                p.AddArc(new RectangleF(b.Rect.X + b.Rect.Width - radius - dim / 2f, b.Rect.Y + b.Rect.Height - radius - dim / 2f, radius, radius), 0, 90);
                p.AddLine(b.Rect.X + b.Rect.Width - radius / 2f, b.Rect.Y + b.Rect.Height - dim / 2f, b.Rect.X + radius / 2f, b.Rect.Y + b.Rect.Height - dim / 2f);
                p.AddArc(new RectangleF(b.Rect.X + dim / 2f, b.Rect.Y + b.Rect.Height - radius - dim / 2f, radius, radius), 90, 90);
                p.AddLine(b.Rect.X + dim / 2f, b.Rect.Y + b.Rect.Height - radius / 2f - dim / 2f, b.Rect.X + dim / 2f, b.Rect.Y + radius / 2f);
                using (var brush = new SolidBrush(Color.FromArgb(3 << 6, c)))
                {
                    g.FillPath(brush, p);
                }
            }
            using (var brush = new SolidBrush(Color.Black))
            {
                using (var format = new StringFormat())
                {
                    format.LineAlignment = StringAlignment.Center;
                    format.Alignment = StringAlignment.Center;
                    // This constructor has no unit argument, so 12 is in points, while the
                    // control's own Font is set in pixels.
                    using (var f = new Font(Font.FontFamily, 12f, Font.Style))
                    {
                        g.DrawString(text, f, brush, b.Rect, format);
                    }
                }
            }
        }

        /// <summary>
        /// Yellow for the upper two rows, red for the lower two; the buttons show no state and
        /// react to no input.
        /// </summary>
        private void DrawButtons(ref Graphics g)
        {
            DrawSingleButton(ref g, "AIR", air, Color.Yellow);
            DrawSingleButton(ref g, "OIL", oil, Color.Yellow);
            DrawSingleButton(ref g, "S1", s1, Color.Yellow);
            DrawSingleButton(ref g, "S2", s2, Color.Yellow);
            DrawSingleButton(ref g, "P1", p1, Color.Red);
            DrawSingleButton(ref g, "P2", p2, Color.Red);
            DrawSingleButton(ref g, "P3", p3, Color.Red);
            DrawSingleButton(ref g, "P4", p4, Color.Red);
        }

        /// <summary>
        /// The three panels share one outline (1-pixel inset, 15-pixel corner arcs). Each is filled
        /// at full colour when it is selected or hovered, otherwise at alpha 16, and labelled in
        /// black with the control's Font.
        /// </summary>
        private void DrawCruise(ref Graphics g)
        {
            float dim = 2f,
                  radius = 15f;
            var autoCruise = new RectColor(autoCruiseArea, Color.Lime);
            using (var p = new GraphicsPath())
            {
                p.AddArc(new RectangleF(autoCruise.Rect.X + dim / 2f, autoCruise.Rect.Y + dim / 2f, radius, radius), 180, 90);
                p.AddLine(autoCruise.Rect.X + radius / 2f, autoCruise.Rect.Y + dim / 2f, autoCruise.Rect.X + autoCruise.Rect.Width - radius / 2f, autoCruise.Rect.Y + dim / 2f);
                p.AddArc(new RectangleF(autoCruise.Rect.X + autoCruise.Rect.Width - radius - dim / 2f, autoCruise.Rect.Y + dim / 2f, radius, radius), 270, 90);
                p.AddLine(autoCruise.Rect.X + autoCruise.Rect.Width - dim / 2f, autoCruise.Rect.Y + radius / 2f, autoCruise.Rect.X + autoCruise.Rect.Width - dim / 2f, autoCruise.Rect.Y + autoCruise.Rect.Height - radius / 2f - dim / 2f);
                p.AddArc(new RectangleF(autoCruise.Rect.X + autoCruise.Rect.Width - radius - dim / 2f, autoCruise.Rect.Y + autoCruise.Rect.Height - radius - dim / 2f, radius, radius), 0, 90);
                p.AddLine(autoCruise.Rect.X + autoCruise.Rect.Width - radius / 2f, autoCruise.Rect.Y + autoCruise.Rect.Height - dim / 2f, autoCruise.Rect.X + radius / 2f, autoCruise.Rect.Y + autoCruise.Rect.Height - dim / 2f);
                p.AddArc(new RectangleF(autoCruise.Rect.X + dim / 2f, autoCruise.Rect.Y + autoCruise.Rect.Height - radius - dim / 2f, radius, radius), 90, 90);
                p.AddLine(autoCruise.Rect.X + dim / 2f, autoCruise.Rect.Y + autoCruise.Rect.Height - radius / 2f - dim / 2f, autoCruise.Rect.X + dim / 2f, autoCruise.Rect.Y + radius / 2f);
                // For example, Lime with alpha 16 shows as a faint green outline shape until the
                // panel is hovered or clicked.
                var c = Color.FromArgb(inactiveAlpha, autoCruise.Color);
                if (mode == cruiseMode.auto || hover == cruiseMode.auto)
                    c = autoCruise.Color;
                using (var brush = new SolidBrush(c))
                {
                    g.FillPath(brush, p);
                }
            }
            using (var brush = new SolidBrush(Color.Black))
            {
                using (var format = new StringFormat())
                {
                    format.LineAlignment = StringAlignment.Center;
                    format.Alignment = StringAlignment.Center;
                    g.DrawString("AUTO" + Environment.NewLine + "CRUISE", Font, brush, autoCruise.Rect, format);
                }
            }
            var normalCruise = new RectColor(normalCruiseArea, Color.Yellow);
            using (var p = new GraphicsPath())
            {
                p.AddArc(new RectangleF(normalCruise.Rect.X + dim / 2f, normalCruise.Rect.Y + dim / 2f, radius, radius), 180, 90);
                p.AddLine(normalCruise.Rect.X + radius / 2f, normalCruise.Rect.Y + dim / 2f, normalCruise.Rect.X + normalCruise.Rect.Width - radius / 2f, normalCruise.Rect.Y + dim / 2f);
                p.AddArc(new RectangleF(normalCruise.Rect.X + normalCruise.Rect.Width - radius - dim / 2f, normalCruise.Rect.Y + dim / 2f, radius, radius), 270, 90);
                p.AddLine(normalCruise.Rect.X + normalCruise.Rect.Width - dim / 2f, normalCruise.Rect.Y + radius / 2f, normalCruise.Rect.X + normalCruise.Rect.Width - dim / 2f, normalCruise.Rect.Y + normalCruise.Rect.Height - radius / 2f - dim / 2f);
                p.AddArc(new RectangleF(normalCruise.Rect.X + normalCruise.Rect.Width - radius - dim / 2f, normalCruise.Rect.Y + normalCruise.Rect.Height - radius - dim / 2f, radius, radius), 0, 90);
                p.AddLine(normalCruise.Rect.X + normalCruise.Rect.Width - radius / 2f, normalCruise.Rect.Y + normalCruise.Rect.Height - dim / 2f, normalCruise.Rect.X + radius / 2f, normalCruise.Rect.Y + normalCruise.Rect.Height - dim / 2f);
                p.AddArc(new RectangleF(normalCruise.Rect.X + dim / 2f, normalCruise.Rect.Y + normalCruise.Rect.Height - radius - dim / 2f, radius, radius), 90, 90);
                p.AddLine(normalCruise.Rect.X + dim / 2f, normalCruise.Rect.Y + normalCruise.Rect.Height - radius / 2f - dim / 2f, normalCruise.Rect.X + dim / 2f, normalCruise.Rect.Y + radius / 2f);
                var c = Color.FromArgb(inactiveAlpha, normalCruise.Color);
                if (mode == cruiseMode.normal || hover == cruiseMode.normal)
                    c = normalCruise.Color;
                using (var brush = new SolidBrush(c))
                {
                    g.FillPath(brush, p);
                }
            }
            using (var brush = new SolidBrush(Color.Black))
            {
                using (var format = new StringFormat())
                {
                    format.LineAlignment = StringAlignment.Center;
                    format.Alignment = StringAlignment.Center;
                    g.DrawString("NORMAL" + Environment.NewLine + "CRUISE", Font, brush, normalCruise.Rect, format);
                }
            }
            var pursuitCruise = new RectColor(pursuitArea, Color.Violet);
            using (var p = new GraphicsPath())
            {
                p.AddArc(new RectangleF(pursuitCruise.Rect.X + dim / 2f, pursuitCruise.Rect.Y + dim / 2f, radius, radius), 180, 90);
                p.AddLine(pursuitCruise.Rect.X + radius / 2f, pursuitCruise.Rect.Y + dim / 2f, pursuitCruise.Rect.X + pursuitCruise.Rect.Width - radius / 2f, pursuitCruise.Rect.Y + dim / 2f);
                p.AddArc(new RectangleF(pursuitCruise.Rect.X + pursuitCruise.Rect.Width - radius - dim / 2f, pursuitCruise.Rect.Y + dim / 2f, radius, radius), 270, 90);
                p.AddLine(pursuitCruise.Rect.X + pursuitCruise.Rect.Width - dim / 2f, pursuitCruise.Rect.Y + radius / 2f, pursuitCruise.Rect.X + pursuitCruise.Rect.Width - dim / 2f, pursuitCruise.Rect.Y + pursuitCruise.Rect.Height - radius / 2f - dim / 2f);
                p.AddArc(new RectangleF(pursuitCruise.Rect.X + pursuitCruise.Rect.Width - radius - dim / 2f, pursuitCruise.Rect.Y + pursuitCruise.Rect.Height - radius - dim / 2f, radius, radius), 0, 90);
                p.AddLine(pursuitCruise.Rect.X + pursuitCruise.Rect.Width - radius / 2f, pursuitCruise.Rect.Y + pursuitCruise.Rect.Height - dim / 2f, pursuitCruise.Rect.X + radius / 2f, pursuitCruise.Rect.Y + pursuitCruise.Rect.Height - dim / 2f);
                p.AddArc(new RectangleF(pursuitCruise.Rect.X + dim / 2f, pursuitCruise.Rect.Y + pursuitCruise.Rect.Height - radius - dim / 2f, radius, radius), 90, 90);
                p.AddLine(pursuitCruise.Rect.X + dim / 2f, pursuitCruise.Rect.Y + pursuitCruise.Rect.Height - radius / 2f - dim / 2f, pursuitCruise.Rect.X + dim / 2f, pursuitCruise.Rect.Y + radius / 2f);
                var c = Color.FromArgb(inactiveAlpha, pursuitCruise.Color);
                if (mode == cruiseMode.pursuit || hover == cruiseMode.pursuit)
                    c = pursuitCruise.Color;
                using (var brush = new SolidBrush(c))
                {
                    g.FillPath(brush, p);
                }
            }
            using (var brush = new SolidBrush(Color.Black))
            {
                using (var format = new StringFormat())
                {
                    format.LineAlignment = StringAlignment.Center;
                    format.Alignment = StringAlignment.Center;
                    g.DrawString("PURSUIT", Font, brush, pursuitCruise.Rect, format);
                }
            }
        }
        #endregion
    }
    #endregion

    #region Vu
    /// <summary>
    /// A plain model of the meter's range, value and colours. Setters only store values and raise
    /// no notification, so the owner must re-run its layout after a change.
    /// </summary>
    internal class Vu
    {
        public SliderOrientation Direction
        {
            get
            {
                return direction;
            }

            set
            {
                if (direction == value)
                    return;
                direction = value;
            }
        }

        /// <summary>
        /// Values below 1 are ignored, which keeps the divisions by Bricks in the layout non-zero.
        /// </summary>
        public int Bricks
        {
            get
            {
                return bricks;
            }

            set
            {
                if (bricks == value)
                    return;
                if (value < 1)
                    return;
                bricks = value;
            }
        }

        /// <summary>
        /// A Minimum above the current Maximum is stored as Maximum; for example, with Maximum 0,
        /// setting 5 stores 0.
        /// </summary>
        public int Minimum
        {
            get
            {
                return min;
            }

            set
            {
                if (min == value)
                    return;
                if (value > max)
                    min = max;
                else
                    min = value;
            }
        }

        /// <summary>
        /// A Maximum below the current Minimum is stored as Minimum, so Minimum never ends up
        /// greater than Maximum.
        /// </summary>
        public int Maximum
        {
            get
            {
                return max;
            }

            set
            {
                if (max == value)
                    return;
                if (value < min)
                    max = min;
                else
                    max = value;
            }
        }

        /// <summary>
        /// The value is clamped into Minimum..Maximum when set. Changing the bounds afterwards does
        /// not re-clamp a value already stored.
        /// </summary>
        public int Value
        {
            get
            {
                return v;
            }

            set
            {
                if (value == v)
                    return;
                if (value < min)
                    v = min;
                else if (value > max)
                    v = max;
                else
                    v = value;
            }
        }

        public Color ForeColor
        {
            get
            {
                return vColor;
            }

            set
            {
                if (value == vColor)
                    return;
                vColor = value;
            }
        }

        public Color BackColor
        {
            get
            {
                return backColor;
            }

            set
            {
                if (value == backColor)
                    return;
                backColor = value;
            }
        }

        /// <summary>
        /// Defaults are vertical, 10 bricks, range 0..100 and value 0, red on black; the picture
        /// box overrides all but the direction.
        /// </summary>
        private SliderOrientation direction = SliderOrientation.Vertical;
        private int bricks = 10,
                    min = 0,
                    max = 100,
                    v = 0;
        private Color vColor = Color.Red,
                      backColor = Color.Black;
    }
    #endregion

    #region RectColor
    /// <summary>
    /// Pairs a rectangle with a fill colour. It holds the computed bricks and, during painting,
    /// each button or panel being drawn.
    /// </summary>
    internal class RectColor
    {
        public RectangleF Rect
        {
            get;
            set;
        }

        public Color Color
        {
            get;
            set;
        }

        public RectColor(RectangleF rect, Color c)
        {
            Rect = rect;
            Color = c;
        }
    }
    #endregion
}

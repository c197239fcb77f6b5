/*
 * Draws an audio level meter as a row or column of equal bricks, lit up to the current value and
 * tinted by threshold and peak zones. Vu holds the settings and clamps them to its own range, but
 * it triggers nothing itself. VuMeter exposes the same settings, writes them to its Vu, and then
 * calls ResizeControl and Invalidate. ResizeControl turns the numbers into a list of brick offsets
 * and colours for the current size. OnPaint hands that list to DrawBricks, which only fills
 * rectangles. A Value change that survives clamping raises ValueChanged with the old and new
 * values.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Text;



namespace TelneRel.Controls.Oxygen
{
    /// <summary>
    /// Class to hold vu meter to draw.
    /// </summary>
    public class Vu
    {
        /// <summary>
        /// Gets or sets the VuMeter direction.
        /// </summary>
        public SliderOrientation Direction
        {
            get { return direction; }
            set
            {
                if (direction == value) return;
                direction = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter brightness alpha greater than 0.
        /// </summary>
        public byte Brightness
        {
            get { return brightness; }
            set
            {
                if (brightness == value) return;
                brightness = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter bricks number greater than 0.
        /// </summary>
        public int Bricks
        {
            get { return bricks; }
            set
            {
                if (bricks == value) return;
                // Counts below one are ignored and the old count is kept, so the brick count never
                // drops under one.
                if (value < 1) return;
                bricks = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter minimum value.
        /// </summary>
        public int Minimum
        {
            get { return min; }
            set
            {
                if (min == value) return;
                // A minimum above the current maximum is held at the maximum, e.g. 150 with
                // maximum 100 stores 100; the stored Value, Peak and Threshold are not re-clamped
                // here.
                if (value > max) min = max;
                else min = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter maximum value.
        /// </summary>
        public int Maximum
        {
            get { return max; }
            set
            {
                if (max == value) return;
                // A maximum below the minimum is raised to the minimum, so Minimum <= Maximum
                // holds after either setter.
                if (value < min) max = min;
                else max = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter value.
        /// </summary>
        public int Value
        {
            get { return v; }
            set
            {
                if (value == v) return;
                // Clamped to the range in force at the time of the call, e.g. 120 with range 0 to
                // 100 stores 100.
                if (value < min) v = min;
                else if (value > max) v = max;
                else v = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter value color.
        /// </summary>
        public Color ValueColor
        {
            get { return vColor; }
            set
            {
                if (value == vColor) return;
                vColor = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter peak value.
        /// </summary>
        public int Peak
        {
            get { return peak; }
            set
            {
                if (peak == value) return;
                // Peak and Threshold are clamped to the range the same way as Value.
                if (value < min) peak = min;
                else if (value > max) peak = max;
                else peak = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter peak color.
        /// </summary>
        public Color PeakColor
        {
            get { return pColor; }
            set
            {
                if (value == pColor) return;
                pColor = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter threshold value.
        /// </summary>
        public int Threshold
        {
            get { return threshold; }
            set
            {
                if (threshold == value) return;
                if (value < min) threshold = min;
                else if (value > max) threshold = max;
                else threshold = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter threshold color.
        /// </summary>
        public Color ThresholdColor
        {
            get { return tColor; }
            set
            {
                if (value == tColor) return;
                tColor = value;
            }
        }
        /// <summary>
        /// Gets or sets the vu meter back color.
        /// </summary>
        public Color BackColor
        {
            get { return backColor; }
            set
            {
                if (value == backColor) return;
                backColor = value;
            }
        }

        private SliderOrientation direction = SliderOrientation.Vertical;
        /// <summary>
        /// Zero makes VuMeter draw unlit bricks in its ForeColor; above zero, it is the alpha
        /// applied to the brick's own colour instead.
        /// </summary>
        private byte brightness = 0;
        private int bricks = 10;
        private int min = 0;
        private int max = 100;
        private int v = 0;
        private Color vColor = Color.Lime;
        /// <summary>
        /// Peak and threshold start at the minimum, which maps to zero pixels and so gives them no
        /// zone until they are set higher.
        /// </summary>
        private int peak = 0;
        private Color pColor = Color.Red;
        private int threshold = 0;
        private Color tColor = Color.Yellow;
        /// <summary>
        /// VuMeter copies its ForeColor into this in its constructor and ForeColor setter.
        /// </summary>
        private Color backColor = Color.Black;

        /// <summary>
        /// Constructor.
        /// </summary>
        public Vu() { }
    }

    /// <summary>
    /// Class to hold point - color.
    /// </summary>
    public class PointColor
    {
        /// <summary>
        /// Gets or sets the point float value.
        /// </summary>
        public float Point { get; set; }
        /// <summary>
        /// Gets or sets the color.
        /// </summary>
        public Color Color { get; set; }
        /// <summary>
        /// Constructor.
        /// </summary>
        /// <param name="pnt">Point float value.</param>
        /// <param name="c">Color.</param>
        public PointColor(float pnt, Color c)
        {
            // VuMeter stores here a brick's pixel offset along the meter axis, from the left or
            // top edge.
            Point = pnt;
            Color = c;
        }
    }

    /// <summary>
    /// Control to represent audio vu meter.
    /// </summary>
    [Serializable]
    [Designer(typeof(VuMeterDesigner))]
    [ToolboxBitmap(typeof(HScrollBar))]
    [DefaultEvent("ValueChanged")]
    [DefaultProperty("Name")]
    public class VuMeter : UserControl, IBackColor
    {
        /// <summary>
        /// Occurs when the vu meter value is changed.
        /// </summary>
        public event SliderValueChangedHandler ValueChanged;

        #region Properties
        /// <summary>
        /// Gets or sets the vu meter direction.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter direction.")]
        public SliderOrientation Direction
        {
            // Each getter returns the Vu default when meter is null, and each setter then does
            // nothing.
            get { if (meter == null) return SliderOrientation.Vertical; else return meter.Direction; }
            set
            {
                if (meter == null) return;
                if (meter.Direction == value) return;
                meter.Direction = value;
                // This setter and those for Brightness, Bricks, the range, Value, Peak and
                // Threshold can change brick layout or colours, so each one rebuilds the brick
                // list before repainting.
                ResizeControl();
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter brightness alpha value.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter brightness alpha value.")]
        public byte Brightness
        {
            get { if (meter == null) return 0; else return meter.Brightness; }
            set
            {
                if (meter == null) return;
                if (meter.Brightness == value) return;
                meter.Brightness = value;
                ResizeControl();
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter bricks number value.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter bricks number value.")]
        public int Bricks
        {
            get { if (meter == null) return 10; else return meter.Bricks; }
            set
            {
                if (meter == null) return;
                if (meter.Bricks == value) return;
                // The same lower bound as Vu.Bricks, checked here so an invalid count causes no
                // rebuild.
                if (value < 1) return;
                meter.Bricks = value;
                ResizeControl();
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter minimum value.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter minimum value.")]
        public int Minimum
        {
            get { if (meter == null) return 0; else return meter.Minimum; }
            set
            {
                if (meter == null) return;
                if (meter.Minimum == value) return;
                if (value > meter.Maximum) meter.Minimum = meter.Maximum;
                else meter.Minimum = value;
                // After the new minimum is stored, Value is raised to it if needed; Peak and
                // Threshold keep their old numbers.
                if (meter.Value < meter.Minimum) meter.Value = meter.Minimum;
                ResizeControl();
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter maximum value.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter maximum value.")]
        public int Maximum
        {
            get { if (meter == null) return 100; else return meter.Maximum; }
            set
            {
                if (meter == null) return;
                if (meter.Maximum == value) return;
                if (value < meter.Minimum) meter.Maximum = meter.Minimum;
                else meter.Maximum = value;
                ResizeControl();
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter value.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter value.")]
        public int Value
        {
            get { if (meter == null) return 0; else return meter.Value; }
            set
            {
                if (meter == null) return;
                if (value == meter.Value) return;
                // The old value is captured before clamping so the event can report both ends.
                int oldValue = meter.Value;
                if (value < meter.Minimum) meter.Value = meter.Minimum;
                else if (value > meter.Maximum) meter.Value = meter.Maximum;
                else meter.Value = value;
                ResizeControl();
                this.Invalidate();
                // Fires only when clamping left a different value, e.g. with maximum 100 and Value
                // 100, setting 150 clamps back to 100 and raises nothing.
                if (ValueChanged != null && meter.Value != oldValue) ValueChanged(this, new SliderEventArgs(0, oldValue, meter.Value));
            }
        }
        /// <summary>
        /// Gets or sets the vu meter value color.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter value color.")]
        public Color ValueColor
        {
            get { if (meter == null) return Color.Lime; else return meter.ValueColor; }
            set
            {
                if (meter == null) return;
                if (value == meter.ValueColor) return;
                meter.ValueColor = value;
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter peak value.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter peak value.")]
        public int Peak
        {
            get { if (meter == null) return 0; else return meter.Peak; }
            set
            {
                if (meter == null) return;
                if (meter.Peak == value) return;
                if (value < meter.Minimum) meter.Peak = meter.Minimum;
                else if (value > meter.Maximum) meter.Peak = meter.Maximum;
                else meter.Peak = value;
                ResizeControl();
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter peak color.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter peak color.")]
        public Color PeakColor
        {
            get { if (meter == null) return Color.Red; else return meter.PeakColor; }
            set
            {
                if (meter == null) return;
                if (value == meter.PeakColor) return;
                meter.PeakColor = value;
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter threshold value.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter threshold value.")]
        public int Threshold
        {
            get { if (meter == null) return 0; else return meter.Threshold; }
            set
            {
                if (meter == null) return;
                if (meter.Threshold == value) return;
                if (value < meter.Minimum) meter.Threshold = meter.Minimum;
                else if (value > meter.Maximum) meter.Threshold = meter.Maximum;
                else meter.Threshold = value;
                ResizeControl();
                this.Invalidate();
            }
        }
        /// <summary>
        /// Gets or sets the vu meter threshold color.
        /// </summary>
        [Category("VuMeter")]
        [Description("Gets or sets the vu meter threshold color.")]
        public Color ThresholdColor
        {
            get { if (meter == null) return Color.Yellow; else return meter.ThresholdColor; }
            set
            {
                if (meter == null) return;
                if (value == meter.ThresholdColor) return;
                meter.ThresholdColor = value;
                this.Invalidate();
            }
        }
        public override Color ForeColor
        {
            get { return base.ForeColor; }
            set
            {
                if (value == base.ForeColor) return;
                base.ForeColor = value;
                // The meter's BackColor follows ForeColor, which is the colour ResizeControl and
                // GetDisableColor give unlit bricks when Brightness is zero.
                if (meter != null) meter.BackColor = base.ForeColor;
                this.Invalidate();
            }
        }
        #endregion

        private Vu meter = new Vu();

        /// <summary>
        /// Set by ResizeControl: the brick's length along the axis, and the full control height or
        /// width across it.
        /// </summary>
        private SizeF brickSize = SizeF.Empty;

        /// <summary>
        /// The bricks in draw order, each with its offset and colour; rebuilt as a new list on each
        /// ResizeControl and only read by DrawBricks.
        /// </summary>
        private List<PointColor> fBricks = new List<PointColor>();

        /// <summary>
        /// Constructor.
        /// </summary>
        public VuMeter()
        {
            // Double buffering keeps the many brick fills on each Invalidate from showing partly
            // drawn frames.
            this.DoubleBuffered = true;
            this.BackColor = Color.Black;
            base.ForeColor = Color.White;

            meter = new Vu();
            // With these defaults, unlit bricks are white on a black background until Brightness
            // or ForeColor is changed.
            meter.BackColor = ForeColor;

            brickSize = SizeF.Empty;
            fBricks = new List<PointColor>();
        }
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            // Builds the brick list for the size the control has when its window appears.
            ResizeControl();
            this.Invalidate();
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Graphics g = e.Graphics;
            // The graphics state is saved before the quality settings change and restored in
            // finally, so the settings last only for the bricks, even if drawing throws.
            GraphicsState gs = g.Save();
            try
            {
                g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;
                g.InterpolationMode = InterpolationMode.HighQualityBilinear;
                g.CompositingQuality = CompositingQuality.HighQuality;
                g.PixelOffsetMode = PixelOffsetMode.HighQuality;
                g.SmoothingMode = SmoothingMode.AntiAlias;

                // Painting does no layout work; it only draws the list ResizeControl prepared.
                DrawBricks(ref g);
            }
            finally { if (g != null && gs != null) g.Restore(gs); }
            g = null;
            gs = null;
        }
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            ResizeControl();
            this.Invalidate();
        }

        private void ResizeControl()
        {
            // Needs at least one brick and a non-empty range, because both appear as divisors
            // below; otherwise the previous list and brick size stay in place.
            if (meter == null) return;
            if (!(meter.Bricks > 0)) return;
            if (meter.Maximum == meter.Minimum) return;
            float width = 1;
            float spacer = 0;
            float vW = 0;
            float tW = 0;
            float pW = 0;
            if (meter.Direction == SliderOrientation.Horizontal)
            {
                // Horizontal example with Width 200 and 10 bricks: spacer = (200 - 10) / 11 ≈
                // 17.27 and width = (200 - 172.7) / 10 ≈ 2.73, so spacer plus width is 20, which
                // is Width / Bricks.
                spacer = (float)(this.Width - meter.Bricks * 1d) / (meter.Bricks + 1);
                width = (float)(this.Width - spacer * meter.Bricks * 1d) / meter.Bricks;
                // width acts as the gap between bricks and is held at one pixel minimum; at that
                // minimum the step exceeds Width / Bricks.
                if (width < 1) width = 1;
                // spacer becomes the drawn length of each brick along the axis, and the other side
                // spans the full control height.
                brickSize = new SizeF(spacer, this.Height);
                // vW, tW and pW map Value, Threshold and Peak onto pixels as (x - Minimum) /
                // (Maximum - Minimum) * Width, e.g. Value 50 in a range of 0 to 100 gives 100.
                vW = (float)(Math.Abs(meter.Value - meter.Minimum) * 1d / Math.Abs(meter.Maximum - meter.Minimum) * this.Width);
                tW = (float)(Math.Abs(meter.Threshold - meter.Minimum) * 1d / Math.Abs(meter.Maximum - meter.Minimum) * this.Width);
                pW = (float)(Math.Abs(meter.Peak - meter.Minimum) * 1d / Math.Abs(meter.Maximum - meter.Minimum) * this.Width);
            }
            else if (meter.Direction == SliderOrientation.Vertical)
            {
                // The vertical layout repeats the same arithmetic with Height, and offsets count
                // downwards from the top edge.
                spacer = (float)(this.Height - meter.Bricks * 1d) / (meter.Bricks + 1);
                width = (float)(this.Height - spacer * meter.Bricks * 1d) / meter.Bricks;
                if (width < 1) width = 1;
                brickSize = new SizeF(this.Width, spacer);
                vW = (float)(Math.Abs(meter.Value - meter.Minimum) * 1d / Math.Abs(meter.Maximum - meter.Minimum) * this.Height);
                tW = (float)(Math.Abs(meter.Threshold - meter.Minimum) * 1d / Math.Abs(meter.Maximum - meter.Minimum) * this.Height);
                pW = (float)(Math.Abs(meter.Peak - meter.Minimum) * 1d / Math.Abs(meter.Maximum - meter.Minimum) * this.Height);
            }
            fBricks = new List<PointColor>();
            for (int i = 0; i < meter.Bricks; i++)
            {
                // Brick i sits at i times (spacer + width), e.g. 0, 20, 40 … 180 in the example.
                float point = i * spacer + i * width;
                // A brick is lit when it starts more than one brick length before vW: with vW 100
                // and spacer 17.27, the bricks at 0 to 80 are lit, five of ten.
                bool br = point < vW - spacer;
                Color color = ForeColor;
                // Zones are tested peak first, then threshold, so a brick in both takes the peak
                // colour, and a zero pW or tW switches that zone off. With Threshold 70 and Peak
                // 90 in the example, tW 140 and pW 180 give the brick at 180 the peak colour,
                // those at 140 and 160 the threshold colour, and the rest the value colour.
                if (pW > 0 && point > pW - spacer) { if (br) color = PeakColor; else color = GetDisableColor(PeakColor); }
                else if (tW > 0 && point > tW - spacer) { if (br) color = ThresholdColor; else color = GetDisableColor(ThresholdColor); }
                else { if (br) color = ValueColor; else color = GetDisableColor(ValueColor); }
                fBricks.Add(new PointColor(point, color));
            }
        }
        private Color GetDisableColor(Color current)
        {
            // With Brightness zero, unlit bricks are plain ForeColor; otherwise the brick's colour
            // is reused with Brightness as alpha, e.g. 64 turns Red into ARGB(64, 255, 0, 0).
            Color disableColor = ForeColor;
            if (meter.Brightness > 0)
                disableColor = Color.FromArgb(meter.Brightness, current);
            return disableColor;
        }
        private void DrawBricks(ref Graphics g)
        {
            // Returns quietly when there is nothing to draw with or nothing to draw.
            if (g == null) return;
            if (meter == null) return;
            if (fBricks == null) return;
            int cnt = fBricks.Count;
            for (int i = 0; i < cnt; i++)
            {
                PointColor pnt = fBricks[i];
                if (pnt == null) continue;
                // The offset runs along the meter axis, the cross-axis origin is fixed at 0.5, and
                // every brick uses the same brickSize.
                float X = meter.Direction == SliderOrientation.Horizontal ? pnt.Point : 0.5f;
                float Y = meter.Direction == SliderOrientation.Horizontal ? 0.5f : pnt.Point;
                // Each brick may have its own colour, so a brush is made per brick and disposed by
                // the using block.
                using (SolidBrush br = new SolidBrush(pnt.Color))
                { g.FillRectangle(br, new RectangleF(X, Y, brickSize.Width, brickSize.Height)); }
            }
        }
    }
}

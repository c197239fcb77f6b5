using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    /// <summary>
    /// Represents the properties for CorrelationMeter .
    /// </summary>
    public class CorrelationMeter : UserControl
    {
        #region Private fields
        /// <summary>
        /// Only the horizontal layout is computed and painted; none of the shown members change
        /// this field.
        /// </summary>
        private Orientation barOrientation = Orientation.Horizontal;

        private Rectangle rTrack = new Rectangle();
        private Rectangle rInternal = new Rectangle();
        private Rectangle rLabelScale = new Rectangle();
        private Rectangle rLabelValues = new Rectangle();

        private Color trackColor;

        private Size szFont = new Size(15, 15);
        private Size szMin = new Size(15, 15);
        private Size szMiddle = new Size(15, 15);

        /// <summary>
        /// Doubles on each smooth step, and goes back to 2 when the target is reached or the smooth
        /// mode changes.
        /// </summary>
        private int counterIncrementStep = 2;
        /// <summary>
        /// This is the value currently shown. In smooth mode it lags behind the last requested
        /// value.
        /// </summary>
        private int instant = 90;
        private bool smoothMode = false;
        private Size thumbSize = new Size(15, 5);
        private int min = 0;
        private int max = 180;
        private int limitValue = 90;

        private Color _labelsColor = Color.White;
        private Color _trackOverColor = Color.Red;
        private Color _trackUnderColor = Color.Lime;
        private Color _linesColor = Color.Gray;
        private int _lines = 21;

        private double dStepLines;
        #endregion

        #region Default Constructor
        /// <summary>
        /// Initializes a new instance of the CorrelationMeter control.
        /// </summary>
        public CorrelationMeter()
        {
            // Double buffering, with all painting done in WM_PAINT, avoids flicker from the
            // frequent Invalidate calls. ResizeRedraw repaints the whole control when its size
            // changes.
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.DoubleBuffer, true);
            this.SetStyle(ControlStyles.ResizeRedraw, true);
            this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            this.UpdateStyles();

            this.BackColor = Color.Black;

            thumbSize = new Size(15, 5);
        }
        #endregion

        #region Public properties
        /// <summary>
        /// Gets the meter checked value.
        /// </summary>
        /// <value>
        /// A System.Int32 .NET Framework value containing the meter checked value.
        /// </value>
        [Category("Meter")]
        [Description("Set meter value")]
        [DefaultValue(90)]
        public int Value
        {
            get
            {
                return instant;
            }
            // Values outside Minimum..Maximum (inclusive) throw. Every accepted set recomputes
            // layout and colour and repaints, even if the value is unchanged.
            set
            {
                if ((value >= min) & (value <= max))
                {
                    // Each set moves only one step toward the target and then doubles the step, so
                    // the caller must keep setting the same target. Example from 90 to 100: 92
                    // (step becomes 4), then 96 (step 8), then 100, since the gap of 4 is within
                    // the step.
                    if (this.SmoothEffect)
                    {
                        // A step is taken only when the gap is larger than the step, so it never
                        // overshoots the target.
                        if (Math.Abs(instant - value) > counterIncrementStep)
                        {
                            if (value > instant)
                                instant += counterIncrementStep;
                            else
                                instant -= counterIncrementStep;

                            counterIncrementStep *= 2;
                        }
                        else
                        {
                            counterIncrementStep = 2;
                            instant = value;
                        }
                    }
                    else
                    {
                        instant = value;
                    }

                    CalcObjects();
                    this.Invalidate();
                }
                else
                    throw new ArgumentOutOfRangeException("Value is outside appropriate range (min, max)");
            }
        }

        /// <summary>
        /// Gets or sets whether the value has a smooth effect.
        /// </summary>
        /// <value>
        /// A System.Boolean .NET Framework value containing the value has a smooth effect.
        /// Default value is False.
        /// </value>
        [Category("Meter")]
        [Description("Gets or sets whether the value has a smooth effect.")]
        public bool SmoothEffect
        {
            get
            {
                return smoothMode;
            }
            set
            {
                if (this.smoothMode == value)
                    return;
                this.smoothMode = value;
                // Restarts from the smallest step, so a change of mode never begins with a large
                // leftover jump.
                this.counterIncrementStep = 2;
                this.CalcObjects();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the track size.
        /// </summary>
        /// <value>
        /// A System.Drawing.Size .NET Framework value containing the track size.
        /// </value>
        [Category("Meter")]
        [Description("Gets or sets the track size.")]
        public Size TrackSize
        {
            get
            {
                return thumbSize;
            }
            set
            {
                thumbSize = value;
                CalcObjects();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets the meter minimum value.
        /// </summary>
        /// <value>
        /// A System.Integer .NET Framework value containing the meter minimum value.
        /// </value>
        [Category("Meter")]
        [Description("Set meter markin value")]
        [DefaultValue(0)]
        public int Minimum
        {
            get
            {
                return min;
            }
            set
            {
                // Ignored unless strictly below Maximum. Value and LimitValue are not checked
                // against the new range.
                if (value >= max)
                    return;
                min = value;

                // Sizes are measured again because the scale labels show Minimum and the
                // middle value.
                CalcFontSize();
                CalcObjects();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets the meter maximum value.
        /// </summary>
        /// <value>
        /// A System.Integer .NET Framework value containing the meter maximum value.
        /// </value>
        [Category("Meter")]
        [Description("Set meter markout value")]
        [DefaultValue(180)]
        public int Maximum
        {
            get
            {
                return max;
            }
            set
            {
                // Ignored when below Minimum; a value equal to Minimum is accepted.
                if (value < min)
                    return;
                max = value;

                CalcFontSize();
                CalcObjects();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets the meter limit value.
        /// </summary>
        /// <value>
        /// A System.Integer .NET Framework value containing the meter limit value.
        /// </value>
        [Category("Meter")]
        [Description("Set meter limit value")]
        [DefaultValue(90)]
        public int LimitValue
        {
            get
            {
                return limitValue;
            }
            set
            {
                // Accepted only in Minimum..Maximum-1; other values are silently ignored.
                if ((value < min) || (value >= max))
                    return;
                limitValue = value;
                CalcObjects();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the labels color.
        /// </summary>
        /// <value>
        /// A System.Drawing.Color .NET Framework value containing the labels color.
        /// Default value is White.
        /// </value>
        public Color LabelsColor
        {
            get
            {
                return _labelsColor;
            }

            set
            {
                if (_labelsColor == value)
                    return;
                _labelsColor = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the track over color.
        /// </summary>
        /// <value>
        /// A System.Drawing.Color .NET Framework value containing the track over color.
        /// Default value is Red.
        /// </value>
        public Color TrackOverColor
        {
            get
            {
                return _trackOverColor;
            }
            set
            {
                if (_trackOverColor == value)
                    return;
                _trackOverColor = value;
                this.CalcColors();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the track under color.
        /// </summary>
        /// <value>
        /// A System.Drawing.Color .NET Framework value containing the track under color.
        /// Default value is Lime.
        /// </value>
        public Color TrackUnderColor
        {
            get
            {
                return _trackUnderColor;
            }
            set
            {
                if (_trackUnderColor == value)
                    return;
                _trackUnderColor = value;
                CalcColors();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the lines color.
        /// </summary>
        /// <value>
        /// A System.Drawing.Color .NET Framework value containing the lines color.
        /// Default value is Gray.
        /// </value>
        public Color LinesColor
        {
            get
            {
                return _linesColor;
            }
            set
            {
                if (_linesColor == value)
                    return;
                _linesColor = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the meter lines value.
        /// </summary>
        /// <value>
        /// A System.int .NET Framework value containing the meter lines value.
        /// Default value is 21.
        /// </value>
        [Category("Meter")]
        [Description("Gets or sets the meter lines value.")]
        [DefaultValue(21)]
        public int Lines
        {
            get
            {
                return _lines;
            }
            set
            {
                if (_lines == value)
                    return;
                // The count is checked against the value range: with defaults, 0..179 is accepted.
                // 0 means no grid lines are drawn.
                if (value < min)
                    return;
                if (value >= max)
                    return;
                _lines = value;
                CalcObjects();
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the labels font.
        /// </summary>
        /// <value>
        /// A System.Drawing.Font .NET Framework value containing the labels font.
        /// </value>
        [Category("Meter")]
        [Description("Gets or sets the labels font.")]
        public override Font Font
        {
            get
            {
                return base.Font;
            }
            set
            {
                if (base.Font == value)
                    return;
                base.Font = value;
                // Label sizes are measured for the new font before the layout uses them.
                CalcFontSize();
                CalcObjects();
                this.Invalidate();
            }
        }
        #endregion

        #region Private methods
        /// <summary>
        /// Calc the suitable font size for display the labels.
        /// </summary>
        private void CalcFontSize()
        {
            // Measuring needs a Graphics from the control. Any failure keeps the previous sizes,
            // which start at 15x15.
            try
            {
                using (Graphics g = this.CreateGraphics())
                {
                    this.szFont = g.MeasureString("0", this.Font).ToSize();
                    this.szMin = g.MeasureString(min.ToString(), this.Font).ToSize();
                    // The middle of the range in integers, e.g. 0 + (180 - 0) / 2 = 90. The same
                    // text is drawn in the middle of the top scale.
                    this.szMiddle = g.MeasureString((min + (max - min) / 2).ToString(), this.Font).ToSize();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Calc the control objects.
        /// </summary>
        private void CalcObjects()
        {
            if (this.barOrientation == Orientation.Horizontal)
            {
                // Band centred vertically, one pixel taller than the track on each side. It is
                // later filled with BackColor to hide the grid lines behind the track.
                this.rInternal = new Rectangle(
                    0,
                    (this.Height - thumbSize.Height) / 2 - 1,
                    this.Width,
                    this.thumbSize.Height + 2
                    );

                int xpos = 0;
                // The position is relative to the Minimum..Maximum range. Example: Width 200,
                // Value 90, Minimum 0, Maximum 180 gives ceil(0.5 * 200) = 100. An empty range puts
                // the track at the far left.
                if (max != min)
                    xpos = (int)Math.Ceiling(((double)(instant - min) / (double)(max - min)) * (double)(this.Width));

                // Clamps so the whole track stays inside the control: with a 15-wide track, the
                // centre stays within 7..Width-7.
                if (xpos < thumbSize.Width / 2)
                    xpos = thumbSize.Width / 2;
                else if (xpos > (this.Width - thumbSize.Width / 2))
                    xpos = this.Width - thumbSize.Width / 2;

                this.rTrack = new Rectangle(
                    xpos - thumbSize.Width / 2,
                    (this.Height - thumbSize.Height) / 2,
                    this.thumbSize.Width,
                    this.thumbSize.Height
                    );

                dStepLines = 0;
                // Lines + 1 gaps across the width: 21 lines on a 220-wide control gives a spacing
                // of 10. Zero lines leave the spacing at 0.
                if (_lines > 0)
                    dStepLines = (double)(this.Width) / (double)(_lines + 1);

                // Strips one text height tall at the top and bottom, holding the scale labels and
                // the value labels.
                rLabelScale = new Rectangle(0, 0, this.Width, szFont.Height);
                rLabelValues = new Rectangle(0, this.Height - szFont.Height, this.Width, szFont.Height);
            }
            else if (this.barOrientation == Orientation.Vertical)
            {                
            }

            // The colour depends on Value and LimitValue, so it is recalculated after every layout
            // change.
            CalcColors();
        }

        /// <summary>
        /// Calc the track color based on checked value.
        /// </summary>
        private void CalcColors()
        {
            // The over colour is used when Value is further than (middle - LimitValue) from the
            // middle, where middle is Minimum + (Maximum - Minimum) / 2 in integer division.
            // Example: Minimum 0, Maximum 180 with
            // LimitValue 60 gives the under colour only for 60..120. With the default LimitValue
            // 90, only exactly 90 gets the under colour.
            int middleM = min + (max - min) / 2;
            if ((instant < middleM) && (instant < limitValue))
                trackColor = _trackOverColor;
            else
                if ((instant > middleM) && (instant - middleM > middleM - limitValue))
                    trackColor = _trackOverColor;
                else
                    trackColor = _trackUnderColor;
        }
        #endregion

        #region Overrides
        protected override void OnResize(EventArgs eventargs)
        {
            base.OnResize(eventargs);
            // Layout depends on Width and Height; the repaint itself comes from ResizeRedraw.
            CalcObjects();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if ((e == null) || (e.Graphics == null))
                return;
            
            base.OnPaint(e);

            Graphics g = e.Graphics;
            // The state is saved so the finally block can restore it even if drawing throws.
            System.Drawing.Drawing2D.GraphicsState state = g.Save();
            try
            {
                if (this.barOrientation == Orientation.Horizontal)
                {
                    // Grid lines are drawn first so that the band, label strips and track painted
                    // later cover them.
                    if (_lines > 0)
                    {
                        using (Pen pen = new Pen(this._linesColor))
                        {
                            // Draws Lines + 1 lines, the first at x = 0; the last one is shifted
                            // one pixel left.
                            for (int i = 0; i <= _lines; i++)
                            {
                                double pos = dStepLines * i;
                                if (i == _lines)
                                    g.DrawLine(pen, (int)pos - 1, 0, (int)pos - 1, this.Height);
                                else
                                    g.DrawLine(pen, (int)pos, 0, (int)pos, this.Height);
                            }
                        }
                    }

                    // Hides the grid lines behind the track area.
                    if (!rInternal.IsEmpty)
                    {
                        using (SolidBrush brush = new SolidBrush(this.BackColor))
                        {
                            g.FillRectangle(brush, rInternal);
                        }
                    }

                    // The bottom strip holds fixed labels -1, 0 and 1, whatever Minimum and
                    // Maximum are. The top strip is painted only when this strip is not empty.
                    if (!rLabelValues.IsEmpty)
                    {
                        using (SolidBrush brush = new SolidBrush(this.BackColor))
                        {
                            g.FillRectangle(brush, rLabelValues);
                        }

                        using (SolidBrush brush = new SolidBrush(this._labelsColor))
                        {
                            g.DrawString("-1", this.Font, brush, 0, rLabelValues.Y); //0
                            // Integer division happens before the cast to float, so the position
                            // is a whole pixel.
                            g.DrawString("0", this.Font, brush, (float)((this.Width + 5 - szMiddle.Width) / 2), rLabelValues.Y); //middle
                            g.DrawString("1", this.Font, brush, (this.Width - szMin.Width), rLabelValues.Y); //max
                        }

                        if (!rLabelScale.IsEmpty)
                        {
                            using (SolidBrush brush = new SolidBrush(this.BackColor))
                            {
                                g.FillRectangle(brush, rLabelScale);
                            }
                        }

                        using (SolidBrush brush = new SolidBrush(this._labelsColor))
                        {
                            // The top scale runs with the track: Minimum at the left, the middle
                            // value in the middle, Maximum at the right.
                            g.DrawString(min.ToString(), this.Font, brush, 0, 0); //0
                            g.DrawString((min + (max - min) / 2).ToString(), this.Font, brush, (float)((this.Width - 1 - szFont.Width) / 2), 0); //middle
                            g.DrawString(max.ToString(), this.Font, brush, (this.Width - g.MeasureString(max.ToString(), this.Font).Width), 0); //max
                        }
                    }

                    // The track is drawn last so it sits on top of the band and the grid.
                    if (!rTrack.IsEmpty)
                    {
                        using (SolidBrush brush = new SolidBrush(trackColor))
                        {
                            g.FillRectangle(brush, rTrack);
                        }
                    }
                }
                else if (this.barOrientation == Orientation.Vertical)
                {
                }

            }
            catch
            { 
            }
            finally
            {
                // Drawing exceptions are swallowed so a paint error does not propagate. The saved
                // state is restored in every case.
                if ((g != null) && (state != null))
                    g.Restore(state);
            }

            g = null;
            state = null;
        }
        #endregion

    }
}

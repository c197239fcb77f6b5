/*
 * Renders a needle-style level meter onto a caller's Graphics. It paints a background, a dial
 * wedge, a colored band of LedHeight thickness that lights up to the current level, a centered
 * level and unit caption, optional scale labels, and one or two needles. Callers set Level and
 * PeakLevel, whose setters clamp to LevelMin..LevelMax and refresh calcValue and calcPeak through
 * CalcLevels. Draw then paints with DrawAnalogBorder followed by DrawAnalogDial. MeterScale
 * chooses between a linear mapping and a Log10 remapping of levels before they become angles and
 * band positions.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace TelneRel
{
    /// <summary>
    /// Derives from no control class: it only holds settings and state and paints when Draw is
    /// called. The Category and Description attributes only label properties for a property grid.
    /// </summary>
    class AnalogMeter : IDisposable
    {
        private Color _backcolor = Color.Transparent;
        private Color _backupBackcolor = Color.Transparent;
        private Color _foreColor = Color.Black;

        private Color BorderColor = Color.DimGray;
        private Color DialBackColor = Color.White;

        private Color DialTextLow = Color.Red;
        private Color DialTextNeutral = Color.DarkGreen;
        private Color DialTextHigh = Color.Black;

        private Color DialNeedle = Color.Black;
        private Color DialPeak = Color.Red;

        /// <summary>
        /// Min maps to angle DegHigh and Max to DegLow in every angle formula. The LevelMin and
        /// LevelMax setters keep Min &lt;= Max.
        /// </summary>
        private int Min = -24;   // Low bound
        private int Max = 0;     // High bound

        private int PeakHoldTime = 300; // ms to peak buffer
        private int LevelHoldTime = 0; // ms to grow level
        private int CurrentLevel;
        private int _peakLevel;

        private bool ShowPeak = true;

        /// <summary>
        /// Levels after the optional Log10 remapping, in the same units as Min and Max; they set
        /// the needle angles.
        /// </summary>
        private int calcValue;
        private int calcPeak;

        private string _meterUnit = "dBr";

        private bool ShowDialText = false;
        private bool AnalogDialRegionOnly = false;

        /// <summary>
        /// Radians passed to Math.Sin and Math.Cos: Max is drawn at DegLow and Min at DegHigh, so a
        /// rising level turns the needle from DegHigh toward DegLow.
        /// </summary>
        private double DegLow = 2.5132741228718345;
        private double DegHigh = 3.7699111843077517;

        private Font _font = new Font("Microsoft Sans Serif", 9.25f, FontStyle.Regular);

        private MeterScale FormType = MeterScale.Analog;

        /// <summary>
        /// Radial thickness in pixels of the colored band; the band's inner edge is rext minus this
        /// value.
        /// </summary>
        private int _ledHeight = 16;

        private Color _ColorNormal = Color.Lime;
        private Color _ColorLimit = Color.Yellow;
        private Color _ColorPeak = Color.Red;
        /// <summary>
        /// Both values split the band into normal, limit and peak color zones and are also drawn as
        /// dial labels; nothing clamps them to Min..Max.
        /// </summary>
        private int _StartLimit = -3;
        private int _StartPeak = -9;
        private double _brigthness = 0.2;

        [Category("Analog Meter"),
        Description("Gets or sets the meter's font")]
        public Font Font
        {
            get { return _font; }
            set { _font = value; }
        }

        [Category("Analog Meter"),
        Description("Text (max 10 letters)")]
        public string MeterUnit
        {
            get { return _meterUnit; }
            // Strings longer than 10 characters are ignored silently, and a null value throws
            // because Length is read first.
            set { if (value.Length < 11) _meterUnit = value; }
        }

        [Category("Analog Meter"),
        Description("Show textvalues in dial")]
        public bool ShowTextInDial
        {
            get { return ShowDialText; }
            set { ShowDialText = value; }
        }

        [Category("Analog Meter"),
        Description("Gets or sets the backcolor")]
        public Color Backcolor
        {
            get { return _backcolor; }
            set
            {
                // Writing both fields lets ShowDialOnly swap _backcolor to DialBackColor and later
                // restore this color from _backupBackcolor.
                _backcolor = value;
                _backupBackcolor = value;
            }
        }

        [Category("Analog Meter"),
        Description("Gets or sets the forecolor")]
        public Color Forecolor
        {
            get { return _foreColor; }
            set { _foreColor = value; }
        }

        [Category("Analog Meter"),
        Description("Only show the Analog Dial Panel (Sets BackColor to DialBackColor so antialias won't look bad)")]
        public bool ShowDialOnly
        {
            get { return AnalogDialRegionOnly; }
            set
            {
                AnalogDialRegionOnly = value;
                // DialBackColor is copied at this moment, so changing DialBackground afterwards
                // does not reach _backcolor until this property is set again.
                if (AnalogDialRegionOnly) _backcolor = DialBackColor; else _backcolor = _backupBackcolor;
            }
        }

        [Category("Analog Meter"),
        Description("Color on dial background")]
        public Color DialBackground
        {
            get { return DialBackColor; }
            set { DialBackColor = value; }
        }

        [Category("Analog Meter"),
        Description("Color on Value < 0")]
        public Color DialTextNegative
        {
            get { return DialTextLow; }
            set { DialTextLow = value; }
        }
        [Category("Analog Meter"),
        Description("Color on Value = 0")]
        public Color DialTextZero
        {
            get { return DialTextNeutral; }
            set { DialTextNeutral = value; }
        }
        [Category("Analog Meter"),
        Description("Color on Value > 0")]
        public Color DialTextPositive
        {
            get { return DialTextHigh; }
            set { DialTextHigh = value; }
        }

        [Category("Analog Meter"),
        Description("Color on needle")]
        public Color NeedleColor
        {
            get { return DialNeedle; }
            set { DialNeedle = value; }
        }
        [Category("Analog Meter"),
        Description("Color on Peak needle")]
        public Color PeakNeedleColor
        {
            get { return DialPeak; }
            set { DialPeak = value; }
        }

        [Category("VU Meter"),
        Description("Display value in analog or logarithmic scale")]
        public MeterScale MeterScale
        {
            get { return FormType; }
            set { FormType = value; }
        }

        [Category("VU Meter"),
        Description("Led height (1 to 72 pixels)")]
        public int LedHeight
        {
            get { return _ledHeight; }
            set
            {
                // Clamped to 1..72, e.g. 0 becomes 1 and 100 becomes 72.
                if (value < 1)
                    _ledHeight = 1;
                else if (value > 72)
                    _ledHeight = 72;
                else
                    _ledHeight = value;
            }
        }


        [Category("VU Meter"),
        Description("Min value")]
        public int LevelMin
        {
            get { return Min; }
            set
            {
                // A Min above Max is pulled down to Max. _peakLevel is reset to the new Min, while
                // CurrentLevel keeps its value until Level is set again.
                if (value > Max) value = Max;
                Min = value;
                _peakLevel = value;
            }
        }

        [Category("VU Meter"),
        Description("Max value")]
        public int LevelMax
        {
            get
            {
                return Max;
            }
            set
            {
                // A Max below Min is raised to Min. Current levels are not re-clamped here.
                if (value < Min) value = Min;
                Max = value;
            }
        }

        [Category("VU Meter"),
        Description("The peak level shown (between Min and Max)")]
        public int PeakLevel
        {
            get
            {
                return _peakLevel;
            }
            set
            {
                // Equal values return early, so CalcLevels only runs on a change. Out-of-range
                // values are clamped: with Min -24 and Max 0, 5 becomes 0 and -30 becomes -24.
                if (value != _peakLevel)
                {
                    if (value < Min)
                        _peakLevel = Min;
                    else if (value > Max)
                        _peakLevel = Max;
                    else
                        _peakLevel = value;

                    CalcLevels();
                }
            }
        }

        [Category("VU Meter"),
        Description("The level shown (between Min and Max)")]
        public int Level
        {
            get
            {
                return CurrentLevel;
            }
            set
            {
                // Same rule as PeakLevel: only changes trigger CalcLevels, and values are clamped
                // to Min..Max first.
                if (value != CurrentLevel)
                {
                    if (value < Min)
                        CurrentLevel = Min;
                    else if (value > Max)
                        CurrentLevel = Max;
                    else
                        CurrentLevel = value;

                    CalcLevels();
                }
            }
        }

        [Category("VU Meter"),
        Description("How many mS to linear grow level indicator (0-off and 33 to 500mS)")]
        public int Levelms
        {
            get { return LevelHoldTime; }
            set
            {
                // Zero or negative switches the feature off (0). Values 1..32 round up to 33 and
                // values above 500 become 500, e.g. 10 gives 33.
                if (value <= 0)
                    LevelHoldTime = 0;
                else if (value < 33)
                    LevelHoldTime = 33;
                else if (value > 500)
                    LevelHoldTime = 500;
                else
                    LevelHoldTime = value;
            }
        }

        [Category("VU Meter"),
        Description("How many mS to hold peak indicator (50 to 10000mS)")]
        public int Peakms
        {
            get { return PeakHoldTime; }
            set
            {
                // Clamped to 50..10000, e.g. 20 gives 50.
                if (value < 50)
                    PeakHoldTime = 50;
                else if (value > 10000)
                    PeakHoldTime = 10000;
                else
                    PeakHoldTime = value;
            }
        }

        [Category("VU Meter"),
        Description("Use peak indicator")]
        public bool PeakHold
        {
            get { return ShowPeak; }
            set { ShowPeak = value; }
        }

        [Category("VU Meter - Colors"),
        Description("Normal of Colors")]
        public Color ColorNormal
        {
            get { return _ColorNormal; }
            set { _ColorNormal = value; }
        }

        [Category("VU Meter - Colors"),
        Description("Limit of Colors")]
        public Color ColorLimit
        {
            get { return _ColorLimit; }
            set { _ColorLimit = value; }
        }

        [Category("VU Meter - Colors"),
        Description("Peak of Colors")]
        public Color ColorPeak
        {
            get { return _ColorPeak; }
            set { _ColorPeak = value; }
        }

        public int StartLimit
        {
            get { return _StartLimit; }
            set
            {
                // No range check: any int is stored and used both as a band zone boundary and as a
                // label position.
                if (_StartLimit == value) return;

                _StartLimit = value;

            }
        }

        public int StartPeak
        {
            get { return _StartPeak; }
            set
            {
                if (_StartPeak == value) return;

                _StartPeak = value;
            }
        }

        [Category("VU Meter - Colors"),
        Description("Brigthness of Colors")]
        public double Brigthness
        {
            get { return _brigthness; }
            set
            {
                // Values outside (0, 1] are ignored and the old brightness stays. The
                // non-short-circuit | gives the same result as || here.
                if (value <= 0 | value > 1) return;

                _brigthness = value;
            }
        }

        //----------------------------------------------------------------------------------------
        // PUBLIC METHODS
        //----------------------------------------------------------------------------------------

        public AnalogMeter()
        {
        }

        /// <summary>
        /// Save and Restore bracket the whole paint, so state changed on g while drawing is rolled
        /// back. Order matters: DrawAnalogBorder paints background, band, caption and labels and
        /// also recomputes calcValue. DrawAnalogDial then draws the needles on top, using that
        /// calcValue and the calcPeak from the last CalcLevels.
        /// </summary>
        public void Draw(Graphics g, Rectangle rect)
        {

            GraphicsState gStart = g.Save();

            //Draw the meter 
            DrawAnalogBorder(g, rect);
            DrawAnalogDial(g, rect);

            g.Restore(gStart);
            gStart = null;
        }

        /// <summary>
        /// Copies the level, and the peak when ShowPeak is set, into calcValue and calcPeak,
        /// remapping them through Log10 in that mode. It then raises calcPeak to at least
        /// calcValue, so the peak needle never sits below the level needle. With ShowPeak off,
        /// calcPeak keeps its old value unless that raise applies.
        /// </summary>
        public void CalcLevels()
        {
            calcValue = CurrentLevel;
            if (ShowPeak) calcPeak = _peakLevel;

            if (FormType == MeterScale.Log10)
            {
                // Maps v to log10(v / ((Max - Min) / 10) + 1) * (Max - Min), truncated to int.
                // With Min 0 and Max 100: v 0 gives 0, v 9 gives log10(1.9)*100 = 27, and v 90
                // gives log10(10)*100 = 100, so low levels are spread wider.
                calcValue = (int)(Math.Log10((double)CurrentLevel / ((double)(Max - Min) / 10) + 1) * (Max - Min));
                if (ShowPeak) calcPeak = (int)(Math.Log10((double)_peakLevel / ((double)(Max - Min) / 10) + 1) * (Max - Min));
            }

            if (calcPeak < calcValue) calcPeak = calcValue;
        }

        //----------------------------------------------------------------------------------------
        // PRIVATE METHODS
        //----------------------------------------------------------------------------------------

        /// <summary>
        /// Handle peak. + Values
        /// </summary>
        /// <param name="g"></param>
        /// <param name="rect"></param>
        private void DrawAnalogDial(Graphics g, Rectangle rect)
        {
            // Needles run from radius 0.3W to 0.65W around a pivot at (Width*0.5, Height*1.4),
            // below the bottom of rect. Only Width and Height are used, not rect.X or rect.Y.
            int rin = (int)(rect.Width * 0.3f);
            int rout = (int)(rect.Width * 0.65f);
            double dPos;
            double sin_dPos;
            double cos_dPos;

            using (Pen penn = new Pen(DialNeedle, rect.Width * 0.01f))
            {
                //We are showing the peak pointer
                if (ShowPeak)
                {
                    // The peak needle is drawn first, so the level needle lands on top of it.
                    // Angle = DegHigh - (calcPeak - Min) / (Max - Min) * (DegHigh - DegLow): with
                    // Min -24, Max 0 and calcPeak -6, that is 18/24 = 0.75 of the way from DegHigh
                    // to DegLow. Values at or below Min snap to DegHigh.
                    using (Pen penp = new Pen(DialPeak, rect.Width * 0.01f))
                    {
                        //Force the peak level to be within range (Limit)
                        if (calcPeak > Min)
                            dPos = DegHigh - ((double)(calcPeak - Min) / (Max - Min)) * (DegHigh - DegLow);
                        else
                            dPos = DegHigh;
                        sin_dPos = Math.Sin(dPos);
                        cos_dPos = Math.Cos(dPos);

                        // Each end point is (r*sin + Width*0.5, r*cos + Height*1.4), with r = rin
                        // for the inner end and rout for the outer end.
                        g.DrawLine(penp, (int)(rin * sin_dPos + rect.Width * 0.5), (int)(rin * cos_dPos + rect.Height * 1.4), (int)(rout * sin_dPos + rect.Width * 0.5), (int)(rout * cos_dPos + rect.Height * 1.4));
                    }//penp
                }

                //Force the level (needle) to be within range
                if (calcValue > Min)
                    dPos = DegHigh - ((double)(calcValue - Min) / (Max - Min)) * (DegHigh - DegLow);
                else
                    dPos = DegHigh;

                //Sine, Cosine and a adding for placement of the needle
                sin_dPos = Math.Sin(dPos);
                cos_dPos = Math.Cos(dPos);

                //Draw the needle itself
                g.DrawLine(penn, (int)(rin * sin_dPos + rect.Width * 0.5), (int)(rin * cos_dPos + rect.Height * 1.4), (int)(rout * sin_dPos + rect.Width * 0.5), (int)(rout * cos_dPos + rect.Height * 1.4));
            }//penn
        }


        /// <summary>
        /// Draws one scale label, the integer iValue, centered at radius 0.64W and angle dPos
        /// around the same pivot as the needles. Negatives use DialTextLow, zero DialTextNeutral
        /// and positives DialTextHigh. fFontMeter arrives already scaled and clamped by
        /// DrawAnalogBorder.
        /// </summary>
        private void DrawDialText(Graphics g, int iValue, Rectangle rect, float fFontMeter, double dPos)
        {
            double sin_dPos;
            double cos_dPos;

            int text = (int)(rect.Width * 0.64);

            //Get value
            string s = iValue.ToString();

            Brush myBrush = new SolidBrush(DialTextHigh);
            try
            {
                if (iValue < 0) myBrush = new SolidBrush(DialTextLow);
                if (iValue == 0) myBrush = new SolidBrush(DialTextNeutral);
            }
            catch
            {
                myBrush = new SolidBrush(DialTextHigh);
            }

            using (Font MyFont = new Font(_font.FontFamily, fFontMeter))
            {

                //Sine, Cosine and a adding for placement of the numbers
                sin_dPos = Math.Sin(dPos);
                cos_dPos = Math.Cos(dPos);

                //Center string
                using (StringFormat sf = new StringFormat())
                {
                    sf.Alignment = StringAlignment.Center;
                    sf.LineAlignment = StringAlignment.Center;

                    //Draw value
                    g.DrawString(s, MyFont, myBrush, (int)(text * sin_dPos + rect.Width / 2), (int)(text * cos_dPos + rect.Height * 1.4), sf);
                }
            }//MyFont
            myBrush.Dispose();
        }

        /// <summary>
        /// Paints in layers: the optional background fill, the dial wedge, the colored band, the
        /// level caption, then the scale labels. It also overwrites calcValue from CurrentLevel,
        /// and DrawAnalogDial relies on that value afterwards.
        /// </summary>
        private void DrawAnalogBorder(Graphics g, Rectangle rect)
        {
            /***************** BACKGROUND ***************/
            if (!AnalogDialRegionOnly)
            {
                // Skipped when ShowDialOnly is on, so only the wedge gets painted and the rest of
                // rect is left untouched.
                using (SolidBrush CellBrush = new SolidBrush(_backcolor))
                {
                    g.FillRectangle(CellBrush, rect);
                }
            }
            //Calulate how much of the dial needs to be in color
            double calc;

            // The wedge angle starts at DegHigh*1.05 and steps down by deg before each use, for 20
            // steps, so the wedge reaches past both DegLow and DegHigh.
            double deg = (DegHigh * 1.05 - DegLow / 1.05) / 19;
            double pos = DegHigh * 1.05;    // Use a bit bigger area

            double sin_pos;
            double cos_pos;

            //A new size for our array
            PointF[] anArray = new PointF[40];

            //Cake peace size
            for (int i = 0; i < 20; i++)
            {
                //Extend our area
                pos = pos - deg;
                sin_pos = Math.Sin(pos);
                cos_pos = Math.Cos(pos);
                // The outer arc (0.7W) fills indices 0..18 and the inner arc (0.3W) fills 38 down
                // to 19, because at i = 19 the inner point overwrites index 19. The polygon
                // therefore runs out along one arc and back along the other, and index 39 repeats
                // index 0 to close it.
                anArray[i] = new PointF((float)(sin_pos * rect.Width * 0.7 + rect.Width / 2), (float)(cos_pos * rect.Width * 0.7 + rect.Height * 1.4));
                anArray[38 - i] = new PointF((float)(sin_pos * rect.Width * 0.3 + rect.Width / 2), (float)(cos_pos * rect.Width * 0.3 + rect.Height * 1.4));
            }

            //The array definition (at 39)
            anArray[39] = anArray[0];
            using (GraphicsPath GraphicsPath = new GraphicsPath())
            {
                if (AnalogDialRegionOnly)
                    GraphicsPath.AddPolygon(anArray);
                else
                    GraphicsPath.AddRectangle(rect);
            }
            //Draw Analog Background
            using (SolidBrush DialBackColorBrush = new SolidBrush(DialBackColor))
            {
                g.FillPolygon(DialBackColorBrush, anArray);
            }

            /******************* DIAL **********************/

            // Calculate the number's visibility
            deg = (DegHigh - DegLow) / 18;

            // Outer band radius is 0.6W when labels are shown, since labels sit at 0.64W;
            // otherwise it is 0.65W. For example, Width 200 with labels and LedHeight 16 gives a
            // band from 104 to 120 px.
            int rext = (int)(rect.Width * 0.6);
            if (!ShowTextInDial)
                rext = (int)(rect.Width * 0.65);
            anArray = new PointF[40];   // 20 Squares to color

            pos = DegHigh;  // Around 3,77 for this kind of meter....

            //Draw the color bar in the dial background
            for (int i = 0; i < 20; i++)
            {
                sin_pos = Math.Sin(pos);
                cos_pos = Math.Cos(pos);

                // pos steps down by (DegHigh - DegLow)/18 and is clamped at DegLow, so i = 18 and
                // i = 19 both lie on DegLow. The inner edge fills 0..18 and the outer edge fills
                // 38..19, because the outer point overwrites index 19.
                anArray[i] = new PointF((float)(sin_pos * (rext - _ledHeight) + rect.Width / 2), (float)(cos_pos * (rext - _ledHeight) + rect.Height * 1.4));
                anArray[38 - i] = new PointF((float)(sin_pos * rext + rect.Width / 2), (float)(cos_pos * rext + rect.Height * 1.4));
                pos = pos - deg;
                if (pos < DegLow) pos = DegLow;

            }

            anArray[39] = anArray[0];

            // Recomputed from CurrentLevel with the same Log10 rule as CalcLevels; the needle
            // drawn afterwards uses this value.
            calcValue = CurrentLevel;

            // limitVal is taken from _StartPeak and peakVal from _StartLimit; in Log10 mode both
            // are remapped like the level.
            double limitVal = _StartPeak;
            double peakVal = _StartLimit;
            if (FormType == MeterScale.Log10)
            {
                calcValue = (int)(Math.Log10((double)CurrentLevel / ((double)(Max - Min) / 10) + 1) * (Max - Min));
                limitVal = (int)(Math.Log10((double)_StartPeak / ((double)(Max - Min) / 10) + 1) * (Max - Min));
                peakVal = (int)(Math.Log10((double)_StartLimit / ((double)(Max - Min) / 10) + 1) * (Max - Min));
            }

            // Zone thresholds on a 0..20 scale. With Min -24, Max 0, _StartPeak -9 and _StartLimit
            // -3: nc = 15/24*20 = 12.5 and np = 21/24*20 = 17.5, and a level of -12 gives actual =
            // 10.
            double nc = ((double)(limitVal - Min) / (Max - Min)) * 20;
            double np = ((double)(peakVal - Min) / (Max - Min)) * 20;

            double actual = ((double)(calcValue - Min) / (double)(Max - Min)) * 20;

            //Color the dial
            Color[] colors = new Color[40];
            // i runs 0..39 against those thresholds: below nc it uses _ColorNormal, below np
            // _ColorLimit, and otherwise _ColorPeak, which gives 0..12, 13..17 and 18..39 with the
            // numbers above. Where i exceeds actual, the color is passed through
            // ColorPro.SetBrightness with _brigthness. Each result is stored at 39 - i, in reverse
            // order.
            for (int i = 0; i < 40; i++)
            {
                if (i < nc)
                {
                    if (i > actual)
                        colors[39 - i] = ColorPro.SetBrightness(_ColorNormal, _brigthness);
                    else
                        colors[39 - i] = _ColorNormal;
                }
                else if (i < np)
                {
                    if (i > actual)
                        colors[39 - i] = ColorPro.SetBrightness(_ColorLimit, _brigthness);
                    else
                        colors[39 - i] = _ColorLimit;
                }
                else
                {
                    if (i > actual)
                        colors[39 - i] = ColorPro.SetBrightness(_ColorPeak, _brigthness);
                    else
                        colors[39 - i] = _ColorPeak;
                }
            }


            // SurroundColors pairs colors[k] with anArray[k], and the gradient blends toward white
            // at CenterPoint, the needle pivot.
            using (PathGradientBrush CellBrush = new PathGradientBrush(anArray))
            {
                CellBrush.SurroundColors = colors;
                CellBrush.CenterColor = Color.White;
                CellBrush.CenterPoint = new PointF(rect.Width / 2, rect.Height * 1.4f);
                g.FillPolygon(CellBrush, anArray);
            }

            /***************** TEXT **********************/
            float fontmeter = _font.SizeInPoints;

            // The font size scales against a 180 px reference width and is clamped to 4..72 pt. At
            // 9.25 pt, Width 360 gives 18.5, and Width 60 gives about 3.08, which is raised to 4.
            // A zero width skips the scaling.
            if (rect.Width > 0)
                fontmeter = fontmeter * (rect.Width / 180f);

            if (fontmeter < 4)
                fontmeter = 4;
            if (fontmeter > 72)
                fontmeter = 72;

            //Draw Formatted Value
            using (Font MyFont = new Font(_font.FontFamily, fontmeter))
            {
                using (StringFormat sf = new StringFormat())
                {
                    sf.Alignment = StringAlignment.Center;
                    sf.LineAlignment = StringAlignment.Center;

                    using (SolidBrush MyBrush = new SolidBrush(_foreColor))
                    {
                        // The caption is the clamped Level followed by MeterUnit, centered at
                        // (Width/2, Height*0.7).
                        g.DrawString(Level + " " + _meterUnit, MyFont, MyBrush, rect.Width / 2, rect.Height * 0.7f, sf);
                    }
                }
            }

            // Draw tegnpositions for Min og Max
            if (ShowDialText)
            {
                pos = DegHigh;

                int text = (int)(rect.Width * 0.64);

                // Max is labeled at DegLow and Min at DegHigh; the _StartPeak and _StartLimit
                // labels use the needle angle formula.
                DrawDialText(g, Max, rect, fontmeter, DegLow);
                DrawDialText(g, Min, rect, fontmeter, DegHigh);
                // At or below Min, pos keeps the DegHigh set above.
                if (_StartPeak > Min) pos = DegHigh - ((double)(_StartPeak - Min) / (Max - Min)) * (DegHigh - DegLow);
                DrawDialText(g, _StartPeak, rect, fontmeter, pos);
                // At or below Min, pos keeps the angle left from the _StartPeak step.
                if (_StartLimit > Min) pos = DegHigh - ((double)(_StartLimit - Min) / (Max - Min)) * (DegHigh - DegLow);
                DrawDialText(g, _StartLimit, rect, fontmeter, pos);
            }

        }

        /// <summary>
        /// Disposes whatever font _font holds, including one passed in through the Font setter, and
        /// sets the field to null. Draw reads _font, so it must not run after Dispose. Replacing
        /// Font through the setter does not dispose the previous font.
        /// </summary>
        public void Dispose()
        {
            if (_font != null)
            {
                _font.Dispose();
                _font = null;
            }
        }
    }

}

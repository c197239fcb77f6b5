/*
 * Draws a round knob whose angle is reported through OnValueChanged by mouse drags and keys, or
 * set directly by an external jog/shuttle feed. OnResize derives the drawing rectangles and the
 * rotation centre (x1, y1) from the control size. OnPaint fills a large gradient disc, then
 * rotates the graphics by angleDegrees about the centre so a small three-ring dimple near the top
 * edge orbits it, and overlays a marker line and the Text. Drags and key presses pass an angle to
 * RaiseValueChanged, which fires only when it differs from lastAngleDegrees, while JogShuttle
 * writes angleDegrees from the ratio of feed time to wall-clock time. Colours and font come from
 * the Krypton global palette through InitColors, run at construction and on every Enabled change.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using ComponentFactory.Krypton.Toolkit;


namespace TelneRel.Controls
{
    /// <summary>
    /// Pannello di tipo krypton grafico simile al controllo Jog and Shuttle delle apparecchiature principali
    /// </summary>
    public class KryptonJogWheel : KryptonPanel
    {
        /// <summary>
        /// Delegate to manage event for Krypton Manager
        /// </summary>
        public delegate void ValueChangedHandler(float newAngle, float oldAngle);

        /// <summary>
        /// Event for Krypton Manager
        /// </summary>
        public event ValueChangedHandler OnValueChanged;

        /// <summary>
        /// Equals -180/π, so multiplying radians by it converts to degrees and flips the sign: a
        /// point straight above the centre (atan2 = π/2) becomes -90.
        /// </summary>
        private const double Rad2Deg = -57.29577951308232;
        /// <summary>
        /// Initial X reference
        /// </summary>
        private int x1, x2;
        /// <summary>
        /// Initial Y reference
        /// </summary>
        private int y1, y2;
        /// <summary>
        /// Activated if property is pressed with mouse
        /// </summary>
        private bool pressed = false;

        /// <summary>
        /// Accoglie l'angolo in gradi dell'ultima posizione di mouse calcolata
        /// </summary>
        private float angleDegrees = 0;
        /// <summary>
        /// Accoglie l'ultimo angolo calcolato prima di quello attuale
        /// </summary>
        private float lastAngleDegrees = float.MinValue;
        /// <summary>
        /// Accoglie l'area rettangolare di disegno del pannello
        /// </summary>
        private Rectangle rectArea = new Rectangle();
        /// <summary>
        /// Accoglie rettangolo g.p. per la creazione dello sfondo circolare esterno del controllo
        /// </summary>
        private Rectangle externalRectCircle = new Rectangle();
        /// <summary>
        /// Rettangolo g.p. per disegno cerchio dove ruota il cursore di colore bianco
        /// </summary>
        private Rectangle centerRectCircle = new Rectangle();
        /// <summary>
        /// Accoglie rettangolo g.p. relativo al cerchio più interno dove avvengono le animazioni di colore scuro e chiaro
        /// </summary>
        private Rectangle internalRectCircle = new Rectangle();
        // Coordinate di controllo, calcolate in base all'area di disegno corrente
        private int initX;
        /// <summary>
        /// Top-left corner of the middle dimple circle: initX centres a dim-wide square
        /// horizontally and initY sits offset pixels below the top edge; OnPaint also starts the
        /// marker line at initY.
        /// </summary>
        private int initY;

        /// <summary>
        /// Viene impostato a true in presenza del mouse sopra il controllo
        /// </summary>
        private bool _mouseHover = false;
        /// <summary>
        /// Checked-button palette colours, used for the dimple's middle ring while the mouse hovers
        /// or the knob is pressed; these defaults survive only when the global palette is null.
        /// </summary>
        private Color _gradientCheckStartColor = Color.White;
        private Color _gradientCheckEndColor = Color.Gray;
        // The median
        private Color _gradientCheckMiddleColor = Color.LightGray;

        /// <summary>
        /// Main gradient colours for the large disc and the inner ring; InitColors replaces them
        /// from the palette and lightens end and middle when disabled.
        /// </summary>
        private Color _gradientStartColor = Color.White;
        private Color _gradientEndColor = Color.Gray;
        // The median
        private Color _gradientMiddleColor = Color.LightGray;

        /// <summary>
        /// Accoglie il colore del border usato in Init
        /// </summary>
        private Color borderColor;
        /// <summary>
        /// Accoglie il colore del testo principale quando viene mostrato
        /// </summary>
        private Color textColor;
        /// <summary>
        /// Accoglie il colore del testo quando il controllo è disabilitato, in auto gray
        /// </summary>
        private Color disabledColor;

        /// <summary>
        /// Imposta se il pannello viene fisso a 1:1 o se può essere ridimensionato in altezza
        /// </summary>
        public bool IsVariableSize { get; set; }

        /// <summary>
        /// At the 20×20 default, OnResize computes dim = 19 / 6 = 3 and returns before sizing the
        /// dimple, which needs a width of at least 31 (30 / 6 = 5).
        /// </summary>
        public KryptonJogWheel()
        {
            SetStyle(ControlStyles.Selectable, true);
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            base.UpdateStyles();

            // Keeps the knob out of the tab order even though it is Selectable, so Tab never lands
            // on it.
            base.TabStop = false;
            base.MinimumSize = new Size(10, 10);
            base.BackColor = Color.Transparent;
            base.Size = new Size(20, 20);
            InitColors();
        }

        /// <summary>
        /// Claims the arrow, paging, Home and End keys and, in the same check, passes a fixed angle
        /// to RaiseValueChanged: ±5 for arrows, ±45 for PageUp/PageDown, 90 for End and -90 for
        /// Home. The value is absolute, not added to the last angle, so pressing Up twice in a row
        /// raises at most one event because the second 5 equals lastAngleDegrees.
        /// </summary>
        protected override bool IsInputKey(Keys keyData)
        {
            if (keyData == Keys.Up)
            {
                RaiseValueChanged(5);
                return true;
            }
            if (keyData == Keys.Down)
            {
                RaiseValueChanged(-5);
                return true;
            }
            if (keyData == Keys.Right)
            {
                RaiseValueChanged(5);
                return true;
            }
            if (keyData == Keys.Left)
            {
                RaiseValueChanged(-5);
                return true;
            }
            if (keyData == Keys.PageUp)
            {
                RaiseValueChanged(45);
                return true;
            }
            if (keyData == Keys.PageDown)
            {
                RaiseValueChanged(-45);
                return true;
            }
            if (keyData == Keys.End)
            {
                RaiseValueChanged(90);
                return true;
            }
            if (keyData == Keys.Home)
            {
                RaiseValueChanged(-90);
                return true;
            }
            return base.IsInputKey(keyData);
        }
        protected override void OnEnter(EventArgs e) { base.OnEnter(e); }
        protected override void OnLeave(EventArgs e) { base.OnLeave(e); }

        /// <summary>
        /// pressed gates drag tracking in OnMouseMove and the wheel and switches the middle ring to
        /// the checked colours; JogShuttle also sets it.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            pressed = true;
            base.OnMouseDown(e);
        }
        /// <summary>
        /// Releasing any button ends the press, stopping drag and wheel tracking.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            pressed = false;
            base.OnMouseUp(e);
        }
        /// <summary>
        /// Reloads palette colours because InitColors picks lightened variants when disabled, then
        /// repaints.
        /// </summary>
        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            InitColors();
            base.Invalidate();
        }
        /// <summary>
        /// Hover only changes the middle ring's colours, so a repaint is requested.
        /// </summary>
        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            _mouseHover = true;
            base.Invalidate();
        }
        /// <summary>
        /// Tracks the pointer only during a left-button press; the centre it is measured against
        /// comes from OnResize.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (pressed && e.Button == MouseButtons.Left)
            {
                x2 = e.Location.X;
                y2 = e.Location.Y;
                CalculateAngle();
            }
            base.OnMouseMove(e);
        }
        /// <summary>
        /// While pressed, each wheel notch moves the stored pointer diagonally by Delta (for
        /// example +120 on both axes) and recomputes angleDegrees directly with atan2, so the
        /// drawing turns without raising OnValueChanged.
        /// </summary>
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (pressed)
            {
                x2 += e.Delta;
                y2 += e.Delta;
                angleDegrees = (float)(Math.Atan2(y1 - y2, x2 - x1) * Rad2Deg);
                base.Invalidate();
            }
            base.OnMouseWheel(e);
        }
        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _mouseHover = false;
            base.Invalidate();
        }
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            if (!IsVariableSize) 
                base.Height = base.Width;   // Pannello perfettamente quadrato

            rectArea = new Rectangle(0, 0, this.Width - 1, this.Height - 1);

            // Worked example for a 121-pixel square: rectArea is 120×120, dim = 20, offset = 1,
            // initX = 60 − 10 = 50, initY = 1, so the outer, middle and inner circles are 22, 20
            // and 18 pixels wide, nested on x = 60 near the top, and the centre is (60, 60).
            int dim = (rectArea.Width - rectArea.X) / 6;

            // Returning here keeps the previous circle rectangles and centre while rectArea is
            // already updated.
            if (dim <= 4) return;   // Troppo piccolo e altrimenti si genera DivByZero
            
            // Below dim 12 the offset is 0, so the three dimple circles coincide.
            int offset = dim / 12;

            initX = (rectArea.Width - rectArea.X) / 2 - dim / 2;
            initY = rectArea.Y + offset;

            externalRectCircle = new Rectangle(initX - offset, initY - offset, dim + offset * 2, dim + offset * 2);
            centerRectCircle = new Rectangle(initX, initY, dim, dim);
            internalRectCircle = new Rectangle(initX + offset, initY + offset, dim - offset * 2, dim - offset * 2);

            x1 = (rectArea.Width - rectArea.X) / 2;
            y1 = (rectArea.Height - rectArea.Y) / 2;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (e == null || e.Graphics == null) return;
            // Nothing is drawn until OnResize has set rectArea.
            if (rectArea.IsEmpty) return;

            Graphics g = e.Graphics;
            // The saved state is restored in finally so the transforms and rendering hints set
            // here do not carry over to other painting on the same Graphics.
            GraphicsState state = g.Save();
            try
            {
                if (KryptonManager.CurrentGlobalPalette != null && !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
                {
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                    g.SmoothingMode = SmoothingMode.AntiAlias;
                }

                // The large disc is drawn before any rotation, so only the dimple drawn next turns
                // with angleDegrees.
                DrawBlendGradient(g, rectArea, _gradientStartColor, _gradientEndColor, _gradientMiddleColor, 90f);

                Color currentBorderColor = this.borderColor;

                g.CompositingQuality = CompositingQuality.HighQuality;
                g.SmoothingMode = SmoothingMode.AntiAlias;
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;

                // The rotation centre is the middle of rectArea; translating there, rotating and
                // translating back turns the following drawing about that point, so at 90° the
                // top-centre dimple moves to the right side.
                float xm = ((float)rectArea.Width / 2f) + rectArea.X;
                float ym = ((float)rectArea.Height / 2f) + rectArea.Y;

                g.TranslateTransform(xm, ym);	// translate the origin to rotation center 
                g.RotateTransform(angleDegrees);// Rotate the origin 
                g.TranslateTransform(-xm, -ym);

                ColorBlend blRect = null;

                // Outer ring: vertical gradient from a darkened end colour to the start colour,
                // over a brush rectangle two pixels larger than the circle.
                using (LinearGradientBrush brush = new LinearGradientBrush(new Rectangle(externalRectCircle.X, externalRectCircle.Y, externalRectCircle.Width + 2, externalRectCircle.Height + 2),
                    ControlPaint.Dark(_gradientEndColor), _gradientStartColor, LinearGradientMode.Vertical))
                {
                    g.FillEllipse(brush, externalRectCircle);
                }

                if (_mouseHover || pressed)
                    blRect = GetCircleBlend(_gradientCheckStartColor, _gradientCheckMiddleColor);
                else
                    blRect = GetCircleBlend(_gradientEndColor, _gradientMiddleColor);

                // These brushes span rectArea rather than the small circle, so each ring shows
                // only the slice of the gradient where it is drawn; InterpolationColors replaces
                // the two constructor colours with the full blend.
                using (LinearGradientBrush brushC = new LinearGradientBrush(rectArea, blRect.Colors[0], blRect.Colors[2], 45f))
                {
                    brushC.InterpolationColors = blRect;
                    g.FillEllipse(brushC, centerRectCircle);
                }

                blRect = GetRectBlend(_gradientStartColor, _gradientEndColor, _gradientMiddleColor);
                using (LinearGradientBrush brushI = new LinearGradientBrush(rectArea, blRect.Colors[0], blRect.Colors[4], 90f))
                {
                    brushI.InterpolationColors = blRect;
                    g.FillEllipse(brushI, internalRectCircle);
                }
                
                blRect = null;

                // Clears the rotation so the marker line and text stay upright.
                g.ResetTransform();

                Color BottomColor = this.textColor;
                if (!this.Enabled) BottomColor = this.disabledColor;

                // Riga verticale disegnata al centro, dal bordo superiore
                using (Pen p = new Pen(_gradientEndColor))
                {
                    // Fixed marker at x1 from the dimple's top down to y = inner circle height /
                    // 2; in the 121-pixel example, from y = 1 to y = 9.
                    g.DrawLine(p, new Point(x1, initY), new Point(x1, internalRectCircle.Height / 2));
                }

                // Text is centred in rectArea, drawn with a local font copy that is disposed right
                // after use.
                if (!string.IsNullOrEmpty(Text) && Font != null)
                {
                    using (SolidBrush brushCenter = new SolidBrush(BottomColor))
                    {
                        using (StringFormat sf = new StringFormat())
                        {
                            sf.Alignment = StringAlignment.Center;
                            sf.LineAlignment = StringAlignment.Center;

                            using (Font ff = new Font(Font.FontFamily, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont))
                            {
                                g.DrawString(Text, ff, brushCenter, rectArea, sf);
                            }
                        }
                    }
                }
            }
            catch
            {
                // Any exception while drawing falls back to the panel's own painting instead of
                // propagating.
                base.OnPaint(e);
            }
            finally
            {
                if (g != null && state != null)
                    g.Restore(state);
            }
            
            g = null;
            state = null;
        }

        /// <summary>
        /// Brushes, pens and fonts are disposed where OnPaint creates them, so nothing extra is
        /// released here.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
            }

            base.Dispose(disposing);
        }

        #region Public Methods

        /// <summary>
        /// State kept between JogShuttle calls: previous shuttle flag, previous wall-clock and feed
        /// times in milliseconds, and the last accepted shuttle update as an OLE date.
        /// </summary>
        bool lastShuttleMode = false;
        double lastUtcTimestamp = 0;
        double lastTimestamp = 0;
        double timerShuttleUTC = 0;
        /// <summary>
        /// Shuttle throttle; 500 ms becomes 500 / 1000 / 60 / 60 / 24 ≈ 0.0000058 days when
        /// compared with OLE dates.
        /// </summary>
        int timerShuttleMsec = 500;

        /// <summary>
        /// msec is a feed position in milliseconds. dn2 is feed time advanced per wall-clock
        /// millisecond: if msec moves from 1000 to 1040 while 20 ms pass, dn2 = 2. Jog adds dn2 × 5
        /// degrees (10° here) to the current angle; shuttle sets the angle through
        /// TryParseAngleFromValue (20° here); with neither flag the angle returns to 0. No
        /// OnValueChanged event is raised.
        /// </summary>
        public void JogShuttle(bool jog, bool shuttle, double msec)
        {
            double currentNow = System.DateTime.UtcNow.TimeOfDay.TotalMilliseconds;

            // A zero stored time means no previous call, so the first call measures zero elapsed
            // time on both clocks.
            if (lastTimestamp == 0) lastTimestamp = msec;
            if (lastUtcTimestamp == 0) lastUtcTimestamp = currentNow;

            double dTimestamp = currentNow - lastUtcTimestamp;
            double delapsedMsec = msec - lastTimestamp;
            
            double dn2 = 0;
            // dn2 stays 0 whenever dTimestamp is not positive, such as two calls in the same
            // millisecond or across UTC midnight when TimeOfDay restarts.
            if (dTimestamp > 0) dn2 = delapsedMsec / dTimestamp;

            // True only on the call where shuttle turns from on to off; the angle is forced back
            // to 0 below.
            bool isFirstTime = (shuttle != lastShuttleMode) && shuttle == false;
            lastShuttleMode = shuttle;

            if (jog)
            {
                // A repeated or zero feed position leaves the jog angle unchanged.
                if (msec == lastTimestamp || msec == 0)
                {
                }
                else angleDegrees += (float)(dn2 * 5);
            }
            else if (shuttle)
            {
                // Calls within timerShuttleMsec of the last accepted one return here, before the
                // timestamps and lastAngleDegrees are stored.
                if (System.DateTime.UtcNow.ToOADate() - timerShuttleUTC < timerShuttleMsec / 1000.0 / 60.0 / 60.0 / 24.0) return;

                timerShuttleUTC = System.DateTime.UtcNow.ToOADate();

                if (msec == lastTimestamp || msec == 0)
                {
                    // Position zero resets to 0; a repeated position keeps the last angle, or 0 if
                    // none was recorded.
                    if (msec == 0)
                        angleDegrees = 0;
                    else
                        angleDegrees = (lastAngleDegrees == float.MinValue) ? 0 : lastAngleDegrees;
                }
                else
                {
                    float angle = 0;
                    // A rate beyond ±25 is rejected and the call returns without storing the
                    // timestamps.
                    if (!TryParseAngleFromValue(dn2, out angle)) return;
                    angleDegrees = angle;
                }
            }
            else
            {
                angleDegrees = 0;
            }

            if (isFirstTime) angleDegrees = 0;

            // A non-zero angle paints the middle ring in the pressed colours.
            pressed = (angleDegrees != 0);

            // Repaints only when the angle differs from the last stored one.
            if (lastAngleDegrees != angleDegrees) Invalidate();

            lastAngleDegrees = angleDegrees;
            lastUtcTimestamp = currentNow;
            lastTimestamp = msec;
        }

        #endregion Public Methods

        #region Private Methods

       /// <summary>
       /// Solleva evento su Owner 
       /// </summary>
       /// <param name="angle"></param>
        private void RaiseValueChanged(float angle)
        {
            // The first angle ever seen only seeds lastAngleDegrees and raises no event;
            // afterwards the event carries the new and previous values and fires only on a change.
            if (lastAngleDegrees == float.MinValue) lastAngleDegrees = angle;
            if (angle != lastAngleDegrees)
            {
                // Controllo su notifica se l'oggetto viene utilizzato da designer
                if (OnValueChanged != null)
                    OnValueChanged(angle, lastAngleDegrees);

                lastAngleDegrees = angle;
            }
            // Repaints even when no event fired.
            base.Invalidate();
        }
        /// <summary>
        /// Calcola dopo mouse move
        /// </summary>
        private void CalculateAngle()
        {
            float angle = 0;
            // angleY is inverted so up is positive. The result is a bearing clockwise from
            // straight up: above gives 0, right 90, below 180, left -90, upper left between -90
            // and 0; lower left (both components negative) takes the first branch and lands
            // between -90 and -180.
            double angleY = y1 - y2;
            double angleX = x2 - x1;

            if (angleY < 0 & angleX < 0)
            {
                double Y = Math.Atan2(angleX, angleY);
                angle = (float)((Y * 180d / Math.PI) % 360);
            }
            else
            {
                double X = Math.Atan2(angleY, angleX);
                angle = (float)((90 - ((X * 180d / Math.PI)) % 360));
            }

            RaiseValueChanged(angle);
        }
        /// <summary>
        /// Angle from the same two points using atan of the slope with y pointing down, normalised
        /// to [0, 360). Example: pointer 10 right and 10 below the centre gives atan(1) = 45°,
        /// negated by Rad2Deg to -45, then +360 = 315.
        /// </summary>
        private float GetAngle()
        {
            // I valori di v1 e v2 sono due vettori normalizzati del punto T rispetto a P1 e P2
            // T punto di mouse
            float v1 = (x2 - x1);
            float v2 = (y2 - y1);

            // We don't want to divide by zero
            if (v1 == 0) v1 = 1;

            // Compute the arc tangent in degrees
            double angle = Math.Atan(v2 / v1) * Rad2Deg;

            // We have to adjust the angle based on the quadrant
            // The angle should be between 0 and 360 degrees
            if (v1 < 0 || v2 < 0)
                angle += 180;
            // With the previous test, a right-and-up pointer (v1 > 0, v2 < 0) gets +180 then -180,
            // so only left-side pointers end up shifted by 180.
            if (v1 > 0 && v2 < 0)
                angle -= 180;

            if (angle < 0)
                angle += 360;

            return (float)(angle % 360);
        }
        /// <summary>
        /// Init colors from PaletteGlobal
        /// </summary>
        private void InitColors()
        {
            // Without a global palette nothing changes, keeping the previous colours and font.
            IPalette p = KryptonManager.CurrentGlobalPalette;
            if (p == null) return;

            // When disabled, end, middle and border colours are lightened versions of the enabled
            // ones; the start colour is the same in both states.
            if (!Enabled)
            {
                _gradientStartColor = (Color)p.GetBackColor1(PaletteBackStyle.ContextMenuSeparator, PaletteState.Disabled);
                _gradientEndColor = ControlPaint.Light(p.ColorTable.OverflowButtonGradientEnd);
                _gradientMiddleColor = ControlPaint.Light((Color)p.GetBackColor1(PaletteBackStyle.ControlToolTip, PaletteState.Disabled));
                borderColor = ControlPaint.Light(p.ColorTable.ToolStripBorder);
            }
            else
            {
                _gradientStartColor = (Color)p.GetBackColor1(PaletteBackStyle.ContextMenuSeparator, PaletteState.Disabled);
                _gradientEndColor = p.ColorTable.OverflowButtonGradientEnd;
                _gradientMiddleColor = (Color)p.GetBackColor1(PaletteBackStyle.ControlToolTip, PaletteState.Disabled);
                borderColor = p.ColorTable.ToolStripBorder;
            }
            _gradientCheckStartColor = p.ColorTable.ButtonCheckedGradientBegin;
            _gradientCheckEndColor = p.ColorTable.ButtonCheckedGradientEnd;
            _gradientCheckMiddleColor = p.ColorTable.ButtonCheckedGradientMiddle;

            textColor = (Color)p.GetContentShortTextColor1(PaletteContentStyle.ButtonButtonSpec, PaletteState.Disabled);
            disabledColor = (Color)p.GetContentShortTextColor1(PaletteContentStyle.ButtonButtonSpec, PaletteState.Normal);

            // The font is replaced from the palette each time, so a Font set by the host is
            // overwritten on every Enabled change.
            Font = (Font)p.GetContentShortTextFont(PaletteContentStyle.ButtonSplitSecondary, PaletteState.Disabled);
            p = null;
            Invalidate();
        }

        /// <summary>
        /// Five stops: a lightened LightColor over the first tenth, MiddleColor at the centre,
        /// darkened MiddleColor at 0.9 and darkened DarkColor at the end.
        /// </summary>
        private ColorBlend GetRectBlend(Color LightColor,  Color DarkColor, Color MiddleColor)
        {
            ColorBlend blend = new ColorBlend(5);
            blend.Positions[0] = 0.0f;
            blend.Colors[0] = ControlPaint.Light(LightColor);

            blend.Positions[1] = 0.10f;
            blend.Colors[1] = ControlPaint.Light(LightColor);

            blend.Positions[2] = 0.5f;
            blend.Colors[2] = MiddleColor;

            blend.Positions[3] = 0.9f;
            blend.Colors[3] = ControlPaint.Dark(MiddleColor);

            blend.Positions[4] = 1.0f;
            blend.Colors[4] = ControlPaint.Dark(DarkColor);

            return blend;
        }

        /// <summary>
        /// Three symmetric stops, dark at both ends and a lightened middle, so the ring is
        /// brightest along its centre line.
        /// </summary>
        private ColorBlend GetCircleBlend(Color DarkColor, Color MiddleColor)
        {
            ColorBlend blend = new ColorBlend(3);
            blend.Positions[0] = 0.0f;
            blend.Colors[0] = ControlPaint.Dark(DarkColor);

            blend.Positions[1] = 0.5f;
            blend.Colors[1] = ControlPaint.Light(MiddleColor);

            blend.Positions[2] = 1.0f;
            blend.Colors[2] = ControlPaint.Dark(DarkColor);
            return blend;
        }

        /// <summary>
        /// Disegna gradiente a colori multipli in area data
        /// </summary>
        /// <param name="g"></param>
        /// <param name="rect"></param>
        /// <param name="LightColor"></param>
        /// <param name="DarkColor"></param>
        private void DrawBlendGradient(Graphics g, Rectangle rect, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            if (g == null) return;

            ColorBlend blend = GetRectBlend(LightColor, DarkColor, MiddleColor);

            using (LinearGradientBrush brush = new LinearGradientBrush(rect,
                    blend.Colors[0], blend.Colors[4], Angle))
            {
                brush.InterpolationColors = blend;

                // The ellipse filled is the rectArea field rather than the rect argument; OnPaint
                // passes rectArea, so both match there.
                g.FillEllipse(brush, rectArea);
            }
            blend = null;
        }

        /// <summary>
        /// Maps a shuttle rate to degrees: values beyond ±25 fail with angle 0, the rest are
        /// clamped to ±16 and multiplied by 10 on both branches, giving at most ±160°. Examples:
        /// 1.5 → 15°, 20 → 160°, 30 → false.
        /// </summary>
        public static bool TryParseAngleFromValue(double value, out float angle)
        {
            angle = 0;

            if (value > 25 || value < -25) return false;

            if (value > 16) value = 16;
            if (value < -16) value = -16;

            double abs = Math.Abs(value);

            // Restituisce angolo in gradi
            if (abs <= 1) angle = (float)(value * 10);
            else if (abs > 1) angle = (float)(10 * value);

            return true;
        }

        /// <summary>
        /// Reverse mapping: angles beyond ±180 fail, the rest clamp to ±160 and divide by 10 on
        /// both branches (angle / 160 × 16 equals angle / 10), so 100° → 10 and 170° → 16.
        /// </summary>
        public static bool TryParseValueFromAngle(float angle, out double value)
        {
            value = 0;

            if (angle > 180 || angle < -180) return false;

            if (angle > 160) angle = 160;
            if (angle < -160) angle = -160;

            float abs = Math.Abs(angle);

            if (abs <= 10) value = angle / 10;
            else if (abs > 10) value = angle / 160.0 * 16;

            return true;
        }

        #endregion Private Methods
    }
}

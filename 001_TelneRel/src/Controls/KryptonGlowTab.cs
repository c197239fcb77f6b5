/*
 * Paints a Krypton check button as a tab with a gradient background whose top-right corner is
 * rounded, a border, an elliptical glow that follows the pointer's X position while hovered, and a
 * centered image and text. InitColors reads colors and the font from the current global Krypton
 * palette. It runs at construction, on handle creation and on every palette change, and it
 * rewrites the three gradient colors unless PersistentColors is set. The constructor and OnResize
 * compute the rectangles that OnPaint and DrawGlowEffect draw into, and the mouse handlers record
 * hover state and pointer X for the glow.
 */
using ComponentFactory.Krypton.Toolkit;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    public class KryptonGlowTab : KryptonCheckButton
    {
        /// <summary>
        /// When non-null, InitColors assigns this to Font instead of the palette font; setting it
        /// does not refresh Font until the next InitColors call.
        /// </summary>
        [Category("Appearance-Extended")]
        [Description("Determines the custom font.")]
        public Font CustomFont { get; set; }

        /// <summary>
        /// When true, the text of an enabled, unchecked tab is drawn in glowColor (the palette's
        /// checked gradient end) instead of textColor.
        /// </summary>
        [Category("Appearance-Extended")]
        [Description("Determines whether the text is kryptonized.")]
        public bool TextKryptonized { get; set; }

        /// <summary>
        /// Top stop of the unchecked and disabled background gradients; InitColors overwrites it on
        /// palette changes unless PersistentColors is true.
        /// </summary>
        [Browsable(false)]
        [Category("Appearance-Extended")]
        [DefaultValue("Color.White")]
        [Description("Determines the start gradient color of the button.")]
        public Color GradientStartColor
        {
            get { return _gradientStartColor; }
            set
            {
                _gradientStartColor = value;
                Invalidate();
            }
        }

        [Browsable(false)]
        [Category("Appearance-Extended")]
        [DefaultValue("Color.Gray")]
        [Description("Determines the end gradient color of the button.")]
        public Color GradientEndColor
        {
            get { return _gradientEndColor; }
            set
            {
                _gradientEndColor = value;
                Invalidate();
            }
        }

        [Browsable(false)]
        [Category("Appearance-Extended")]
        [DefaultValue("Color.LightGray")]
        [Description("Determines the middle gradient color of the button.")]
        public Color GradientMiddleColor
        {
            get { return _gradientMiddleColor; }
            set
            {
                _gradientMiddleColor = value;
                Invalidate();
            }
        }

        /// <summary>
        /// When true, InitColors leaves the three gradient colors alone, so values set through
        /// these properties survive palette changes; setting it does not itself re-run InitColors.
        /// </summary>
        [Browsable(false)]
        [Category("Appearance-Extended")]
        [DefaultValue("False")]
        [Description("Indicates whether the colors are persistent.")]
        public bool PersistentColors
        {
            get { return _persistentColors; }
            set
            {
                _persistentColors = value;
                Invalidate();
            }
        }

        /// <summary>
        /// When true and colors are not persistent, InitColors uses a fixed warm three-stop
        /// gradient instead of palette back colors, starting at its next call.
        /// </summary>
        [Browsable(false)]
        [Category("Appearance-Extended")]
        [DefaultValue("False")]
        [Description("Indicates whether the colors are styled.")]
        public bool UseStyledColors
        {
            get { return _useStyledColors; }
            set
            {
                _useStyledColors = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Used for disabled text and as the middle stop of the disabled background, whose bottom
        /// stop is a lighter version of it.
        /// </summary>
        [Browsable(true)]
        [Category("Appearance-Extended")]
        [DefaultValue("Color.White")]
        [Description("Determines the disabled color of the button.")]
        public Color DisabledColor
        {
            get { return _disabledColor; }
            set
            {
                _disabledColor = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Hides the base Text so assignments through this type repaint; assignments made through a
        /// base-typed reference bypass this setter.
        /// </summary>
        public new string Text
        {
            get { return base.Text; }
            set
            {
                base.Text = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Pointer X from the last mouse move, used as the glow's horizontal center.
        /// </summary>
        private int iMouseX;
        /// <summary>
        /// Filled from the palette by InitColors and read only during painting.
        /// </summary>
        private Color glowColor, checkedStartColor, borderColor, textColor, checkedTextColor;
        private Rectangle rectSelected;
        private Rectangle rectArea;
        private Rectangle rectText;
        private Rectangle rectGlow;
        private bool _mouseHover = false;
        /// <summary>
        /// Reset to the control height, so the top-right arc is drawn in a square whose side is
        /// Height.
        /// </summary>
        private int _radius = 5;
        private Color _gradientStartColor = Color.White,
                       _gradientEndColor = Color.Gray,
                       _gradientMiddleColor = Color.LightGray;

        private bool _persistentColors = false;
        private bool _useStyledColors = false;
        private Color _disabledColor = Color.LightGray;

        /// <summary>
        /// Enables double buffering and redraw on resize, builds the rectangles from the initial
        /// size, then hooks palette changes and loads colors.
        /// </summary>
        public KryptonGlowTab()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            UpdateStyles();

            MinimumSize = new System.Drawing.Size(10, 5);

            rectSelected = new Rectangle(1, Height - 3, Width - 1, 3);
            rectArea = new Rectangle(0, 0, Width - 1, Height - 1);
            rectText = new Rectangle(0, 2, Width - 1, Height - 1);
            rectGlow = new Rectangle(0, Height / 2, Width, Height);
            _radius = Height;
            // Subscribes to a static event; Dispose and the finalizer remove the handler so the
            // global manager does not keep the control referenced.
            KryptonManager.GlobalPaletteChanged += new EventHandler(KryptonManager_GlobalPaletteChanged);
            InitColors();
        }

        ~KryptonGlowTab()
        {
            KryptonManager.GlobalPaletteChanged -= new EventHandler(KryptonManager_GlobalPaletteChanged);
        }

        protected override void OnGlobalPaletteChanged(object sender, EventArgs e)
        {
            base.OnGlobalPaletteChanged(sender, e);
            InitColors();
        }
        protected override void OnPaletteChanged(EventArgs e)
        {
            base.OnPaletteChanged(e);
            InitColors();
        }
        /// <summary>
        /// Reloads palette colors and the font once the window handle exists.
        /// </summary>
        protected override void CreateHandle()
        {
            base.CreateHandle();
            InitColors();
        }
        protected override void OnCheckedChanged(EventArgs e)
        {
            base.OnCheckedChanged(e);
            Invalidate();
        }
        /// <summary>
        /// Only sets the flag; the glow appears at the next repaint, which OnMouseMove triggers.
        /// </summary>
        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            _mouseHover = true;
        }
        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _mouseHover = false;
        }
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            iMouseX = e.X;
            Invalidate();
        }
        protected override void OnResize(EventArgs e)
        {
            // Sizes with Width <= 2 or Height <= 4 are skipped entirely, including base.OnResize,
            // so the rectangles keep their previous values.
            if (Width <= 2 | Height <= 4) return;
            base.OnResize(e);
            rectArea = new Rectangle(0, 0, Width - 1, Height - 1);
            rectText = new Rectangle(0, 2, Width - 1, Height - 1);
            rectSelected = new Rectangle(1, rectArea.Height - 3, rectArea.Width - 1, 3);
            _radius = Height;
            // The glow ellipse is widened by a tenth of 1.25 times the area width. For example, at
            // Width 101 and Height 30: rectArea.Width is 100, fsiz = 100 + 25 = 125 and fsiz2 =
            // 12.5, which Convert.ToInt32 rounds to 12 (banker's rounding). That gives rectGlow
            // (-12, 3, 126, 42).
            var fsiz = Convert.ToSingle(rectArea.Width + rectArea.Width / 4);
            var fsiz2 = Convert.ToSingle(fsiz / 10f);
            rectGlow = new Rectangle(-Convert.ToInt32(fsiz2), Height / 2 - Convert.ToInt32(fsiz2), Width + Convert.ToInt32(fsiz2 * 2), Height + Convert.ToInt32(fsiz2));
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            if (g == null) return;

            // Saved so the quality settings changed below are restored in finally.
            GraphicsState state = g.Save();

            try
            {
                //HIGH QUALITY
                if (KryptonManager.CurrentGlobalPalette != null && !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
                {
                    // Antialiasing and ClearType text are used only when a global palette exists
                    // and it does not use system colors.
                    g.CompositingQuality = CompositingQuality.HighQuality;
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                    g.SmoothingMode = SmoothingMode.AntiAlias;
                }

                using (GraphicsPath gp = new GraphicsPath())
                {
                    // Outline is a straight top edge, a 90° arc from 270° in the top-right corner,
                    // the right edge, the bottom and the left edge. At Width 101 and Height 30
                    // (area 100×29, radius 30), the top line runs to x = 70 and the arc's square
                    // is (70, 0, 30, 30). The bottom runs one pixel below rectArea.
                    gp.AddLine(rectArea.X, rectArea.Y, rectArea.X + rectArea.Width - _radius, rectArea.Y);
                    gp.AddArc(rectArea.X + rectArea.Width - _radius, rectArea.Y, _radius, _radius, 270, 90);
                    gp.AddLine(rectArea.X + rectArea.Width, rectArea.Y + _radius, rectArea.X + rectArea.Width, rectArea.Y + rectArea.Height + 1);
                    gp.AddLine(rectArea.X + rectArea.Width, rectArea.Y + rectArea.Height, rectArea.X, rectArea.Y + rectArea.Height + 1);
                    gp.AddLine(rectArea.X, rectArea.Y + rectArea.Height + 1, rectArea.X, rectArea.Y);
                    gp.CloseFigure();

                    //BACKGROUND
                    if (Enabled)
                    {
                        // Checked tabs are a solid checkedStartColor down to the 20% stop, fading
                        // to a lighter version at the bottom. Unchecked tabs run start → middle →
                        // end from top to bottom, and the end is Transparent when the palette
                        // defaults apply.
                        if (Checked)
                            DrawBlendGradient(g, rectArea, gp, checkedStartColor, checkedStartColor, ControlPaint.Light(checkedStartColor), 90f);
                        else
                            DrawBlendGradient(g, rectArea, gp, _gradientStartColor, _gradientEndColor, _gradientMiddleColor, 90f);
                    }
                    else
                    {
                        // The disabled gradient keeps the normal start color at the top and fades
                        // through DisabledColor toward its lighter tint.
                        DrawBlendGradient(g, rectArea, gp, _gradientStartColor, ControlPaint.Light(_disabledColor), _disabledColor, 90f);
                    }

                    using (Pen p = new Pen(borderColor))
                    {
                        // The border is a plain rectangle rather than the rounded path, so its
                        // square corner is drawn over the arc.
                        g.DrawRectangle(p, rectArea);
                    }
                }
                //GLOW
                if (_mouseHover)
                {
                    DrawGlowEffect(g, rectGlow);
                }

                //TEXT & IMAGE
                bool hasImage = false;
                if (Values.Image != null)
                {
                    hasImage = true;
                    // The matrix is the identity except for an alpha scale of 255, so any pixel
                    // with nonzero alpha is clamped to fully opaque.
                    float alpha = 255;
                    float[][] colorMatrix = {
			                    new float[] {1, 0, 0, 0, 0}, //red
			                    new float[] {0, 1, 0, 0, 0}, //green
			                    new float[] {0, 0, 1, 0, 0}, //blue
			                    new float[] {0, 0, 0, alpha, 0}, //alpha
			                    new float[] {0, 0, 0, 0, 1}
		                    };
                    ColorMatrix Color_Matrix = new ColorMatrix(colorMatrix);
                    using (ImageAttributes Image_Attributes = new ImageAttributes())
                    {
                        Image_Attributes.SetColorMatrix(Color_Matrix, ColorMatrixFlag.Default, ColorAdjustType.Bitmap);
                        // Centered with integer division; for example, a 16-pixel image in a
                        // 101-pixel-wide control starts at x = 50 - 8 = 42.
                        g.DrawImage(Values.Image, new Rectangle(Convert.ToInt32(Width / 2 - Values.Image.Width / 2), Convert.ToInt32(Height / 2 - Values.Image.Height / 2), Values.Image.Width, Values.Image.Height), 0, 0, Values.Image.Width, Values.Image.Height, GraphicsUnit.Pixel, Image_Attributes);
                    }
                }
                // Later assignments win: Checked overrides disabled, which overrides
                // TextKryptonized, so a checked but disabled tab still uses checkedTextColor.
                Color c = textColor;
                if (TextKryptonized)
                    c = glowColor;
                if (!Enabled)
                    c = _disabledColor;
                if (Checked)
                    c = checkedTextColor;

                if (!String.IsNullOrEmpty(base.Text) && base.Font != null)
                {
                    using (SolidBrush b = new SolidBrush(c))
                    {
                        using (StringFormat sf = new StringFormat())
                        {
                            sf.Alignment = StringAlignment.Center;
                            // With an image, the text is top-aligned in rectText, which starts at
                            // y = 2, so it sits above the centered image instead of over it.
                            if (hasImage)
                            {
                                sf.LineAlignment = StringAlignment.Near;
                            }
                            else
                            {
                                sf.LineAlignment = StringAlignment.Center;
                            }

                            // A copy of the base font is made and disposed on each paint, leaving
                            // the control's Font untouched.
                            using (Font f = new Font(base.Font.FontFamily, base.Font.Size, base.Font.Style, base.Font.Unit, base.Font.GdiCharSet, base.Font.GdiVerticalFont))
                                g.DrawString(base.Text, f, b, rectText, sf);
                        }
                    }
                }
            }
            catch { }
            finally
            {
                // Restores the quality settings even if drawing threw, because the catch swallows
                // any exception.
                if (g != null)
                    g.Restore(state);

                g = null;
            }
        }
        /// <summary>
        /// Removes the static palette subscription on explicit disposal.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                KryptonManager.GlobalPaletteChanged -= new EventHandler(KryptonManager_GlobalPaletteChanged);
            }

            base.Dispose(disposing);
        }
        private void KryptonManager_GlobalPaletteChanged(object sender, EventArgs e)
        {
            InitColors();
        }
        /// <summary>
        /// Does nothing when there is no global palette, leaving colors and font as they were.
        /// </summary>
        private void InitColors()
        {
            IPalette palette = KryptonManager.CurrentGlobalPalette;
            if (palette == null) return;

            if (!_persistentColors)
            {
                if (_useStyledColors)
                {
                    _gradientStartColor = Color.FromArgb(255, 246, 215);
                    _gradientEndColor = Color.FromArgb(255, 213, 77);
                    _gradientMiddleColor = Color.FromArgb(252, 224, 133);
                }
                else
                {
                    // Palette-derived gradient with a Transparent bottom stop.
                    _gradientStartColor = palette.GetBackColor1(PaletteBackStyle.InputControlStandalone, PaletteState.Normal);
                    _gradientEndColor = Color.Transparent;
                    _gradientMiddleColor = palette.GetBackColor1(PaletteBackStyle.InputControlRibbon, PaletteState.Normal);
                }
            }
            // These colors are refreshed on every call, regardless of PersistentColors.
            glowColor = palette.ColorTable.ButtonCheckedGradientEnd;
            checkedStartColor = palette.ColorTable.ButtonCheckedGradientBegin;
            borderColor = palette.ColorTable.ToolStripBorder;
            textColor = palette.GetContentShortTextColor1(PaletteContentStyle.ButtonInputControl, PaletteState.Normal);
            checkedTextColor = palette.ColorTable.OverflowButtonGradientEnd;
            if (CustomFont == null)
                Font = palette.GetContentShortTextFont(PaletteContentStyle.ButtonNavigatorStack, PaletteState.Normal);
            else
                Font = CustomFont;
            palette = null;

            Invalidate();
        }
        /// <summary>
        /// Fills the ellipse inscribed in rect with a path gradient. It runs from glowColor at
        /// alpha 75 of 255 at the center to transparent at the edge. The center sits at the
        /// pointer's X and 5 pixels below the bottom, so the glow rises from underneath the tab.
        /// </summary>
        private void DrawGlowEffect(Graphics g, Rectangle rect)
        {
            if (g == null) return;

            using (GraphicsPath gp = new GraphicsPath())
            {
                gp.AddEllipse(rect);
                using (PathGradientBrush pgb = new PathGradientBrush(gp))
                {
                    pgb.WrapMode = WrapMode.Clamp;
                    pgb.SurroundColors = new Color[] { Color.Transparent };
                    pgb.CenterColor = Color.FromArgb(75, glowColor);
                    pgb.CenterPoint = new Point(iMouseX, Height + 5);
                    g.FillRectangle(pgb, rect);
                }
            }
        }
        /// <summary>
        /// Same three-stop blend as the path overload, but it fills the whole rectangle.
        /// </summary>
        private void DrawBlendGradient(Graphics g, Rectangle rect, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            if (g == null) return;
            // Stops are the light color at 0, the middle color at 0.2 and the dark color at 1; at
            // 90° they run top to bottom, so a 30-pixel-tall rectangle reaches the middle color 6
            // pixels down.
            ColorBlend blend = new ColorBlend(3);
            blend.Positions[0] = 0f;
            blend.Colors[0] = LightColor;
            blend.Positions[1] = 0.2f;
            blend.Colors[1] = MiddleColor;
            blend.Positions[2] = 1f;
            blend.Colors[2] = DarkColor;
            using (LinearGradientBrush brush = new LinearGradientBrush(rect, blend.Colors[0], blend.Colors[2], Angle))
            {
                brush.InterpolationColors = blend;
                g.FillRectangle(brush, rect);
            }
            blend = null;
        }
        /// <summary>
        /// The brush spans rect, but only the area inside gp is filled.
        /// </summary>
        private void DrawBlendGradient(Graphics g, Rectangle rect, GraphicsPath gp, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            if (g == null) return;
            ColorBlend blend = new ColorBlend(3);
            blend.Positions[0] = 0f;
            blend.Colors[0] = LightColor;
            blend.Positions[1] = 0.2f;
            blend.Colors[1] = MiddleColor;
            blend.Positions[2] = 1f;
            blend.Colors[2] = DarkColor;
            using (LinearGradientBrush brush = new LinearGradientBrush(rect, blend.Colors[0], blend.Colors[2], Angle))
            {
                brush.InterpolationColors = blend;
                g.FillPath(brush, gp);
            }
            blend = null;
        }
    }
}

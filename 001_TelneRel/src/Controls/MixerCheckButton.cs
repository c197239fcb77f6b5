/*
 * Draws a Krypton check button itself in colours read from the global Krypton palette, with an
 * optional drop-down triangle in its lower-right corner. Resize and check changes rebuild the
 * layout rectangles through ReCalcCheckedButton. Palette and enabled changes refresh the colour
 * fields through InitColors. OnPaint then layers background, border, fill, triangle and text from
 * that cached state. For a menu button, a press inside the triangle's hit area raises
 * OnMenuOpenClick instead of the normal click, and the flag set in OnMouseDown makes
 * OnCheckedChanging refuse to check the button for that press.
 */
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Drawing;
using System;
using System.ComponentModel.Design;
using ComponentFactory.Krypton.Toolkit;
using ComponentFactory.Krypton.Navigator;
using System.ComponentModel;


namespace TelneRel.Controls
{
    public class MixerCheckButton : KryptonCheckButton
    {
        /// <summary>
        /// Raised only from OnMouseClick, when a menu button is clicked inside menuRect; the base
        /// click handling is skipped for that click.
        /// </summary>
        public event OnMenuOpenClickEventHandler OnMenuOpenClick;
        public delegate void OnMenuOpenClickEventHandler(MixerCheckButton sender);

        /// <summary>
        /// True between mouse enter and leave; OnMouseMove updates the menu hover state only while
        /// this is set.
        /// </summary>
        private bool _mouseHover = false;
        /// <summary>
        /// True while the pointer is inside menuRect of a menu button; OnPaint uses it to switch
        /// the triangle and text colours.
        /// </summary>
        private bool _mouseOpenMenuHover = false;
        /// <summary>
        /// Set in OnMouseDown when the press lands in menuRect; OnCheckedChanging reads it to
        /// cancel checking, and clears it when it does so.
        /// </summary>
        private bool _openMenuClick = false;
        public bool IsMenuCheckButton { get; set; }

        /// <summary>
        /// Recomputed by ReCalcCheckedButton as (Width - 4) / 12; the unchecked border is shortened
        /// by this many pixels.
        /// </summary>
        private int _radius = 5;
        private Color _gradientCheckStartColor = Color.White;
        private Color _gradientCheckEndColor = Color.Gray;
        private Color _gradientCheckMiddleColor = Color.LightGray;

        private Color _gradientStartColor = Color.White;
        private Color _gradientEndColor = Color.Gray;
        private Color _gradientMiddleColor = Color.LightGray;

        /// <summary>
        /// Layout rectangles and triangle points; they stay empty until ReCalcCheckedButton
        /// rebuilds them on a resize or check change.
        /// </summary>
        private Rectangle rectArea = new Rectangle();
        private Rectangle rectBorder = new Rectangle();
        private Point[] menuRectTriangle = new Point[0];
        private Rectangle menuRect = new Rectangle();
        private Color textColor;
        private Color disabledColor;

        /// <summary>
        /// Double buffering with all painting in WM_PAINT keeps the layered gradients from
        /// flickering, and ResizeRedraw repaints the whole control on every size change, since all
        /// geometry depends on Width and Height.
        /// </summary>
        public MixerCheckButton()
            : base()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            UpdateStyles();

            MinimumSize = new Size(10, 10);
            BackColor = Color.Transparent;
            Size = new Size(20, 20);
            // ReCalcCheckedButton replaces _radius with (Width - 4) / 12 whenever it runs, so this
            // value holds only until the next resize or check change.
            _radius = rectArea.Width / 10;
			
            CheckedColor = Color.Lime;
            // InitColors returns without changes when there is no global palette, which leaves the
            // White, Gray and LightGray defaults above in place.
            InitColors();

        }

        /// <summary>
        /// The disabled start colour is a darkened palette colour, so toggling Enabled must re-read
        /// the palette before repainting.
        /// </summary>
        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            InitColors();
            Invalidate();
        }

        public Color CheckedColor
        {
            get;
            set;
        }

        /// <summary>
        /// When false, OnResize forces Height to equal Width, keeping the button square.
        /// </summary>
        public bool IsSizable
        {
            get;
            set;
        }


        protected override void OnGlobalPaletteChanged(object sender, EventArgs e)
        {
            base.OnGlobalPaletteChanged(sender, e);
            InitColors();
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            _mouseHover = true;
            Invalidate();
        }

        /// <summary>
        /// While the pointer hovers, each move repaints, so the triangle highlight follows the
        /// pointer across menuRect. Example: on an unchecked 40 by 40 button, menuRect spans 24 to
        /// 39 on both axes, so a point at (30, 30) sets the menu hover and (10, 10) clears it.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (_mouseHover)
            {
                if (IsMenuCheckButton)
                {
                    if (menuRect.Contains(e.Location))
                        _mouseOpenMenuHover = true;
                    else
                        _mouseOpenMenuHover = false;

                }

                Invalidate();
            }
            base.OnMouseMove(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            _mouseHover = false;
            _mouseOpenMenuHover = false;
            Invalidate();
        }

        /// <summary>
        /// A click inside menuRect of a menu button raises OnMenuOpenClick instead of passing the
        /// click to the base class; every other click goes through normally.
        /// </summary>
        protected override void OnMouseClick(MouseEventArgs e)
        {
            if (IsMenuCheckButton && menuRect.Contains(e.Location))
            {
                if (OnMenuOpenClick != null)
                    OnMenuOpenClick(this);
            }
            else
            {
                base.OnMouseClick(e);
            }
        }

        /// <summary>
        /// Mouse down arrives before the click that toggles the check state, so the flag recorded
        /// here is already in place when OnCheckedChanging runs for this press.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (IsMenuCheckButton)
                _openMenuClick = menuRect.Contains(e.Location);
            else
                _openMenuClick = false;

            base.OnMouseDown(e);
        }

        /// <summary>
        /// Checked and unchecked states use different geometry, so the rectangles are rebuilt
        /// before the repaint.
        /// </summary>
        protected override void OnCheckedChanged(EventArgs e)
        {
            base.OnCheckedChanged(e);
            ReCalcCheckedButton();
            Invalidate();
        }

        /// <summary>
        /// Assigning Height raises a second resize. On that pass Height already equals Width, so it
        /// only recalculates the layout again. Example: resizing to 40 by 25 gives 40 by 40.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (!IsSizable)
                Height = Width;

            ReCalcCheckedButton();
        }

        /// <summary>
        /// Layers are drawn in a fixed order, each over the last: the background across the clip
        /// rectangle, the border, the body fill, the menu triangle, then the text. Any exception
        /// during drawing falls back to the base class painting.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (e == null || e.Graphics == null) return;
            try
            {
                Graphics g = e.Graphics;

                // Angle 0 makes this gradient run left to right, light at both edges and darkest
                // between 45% and 55% of the width.
                BackBlendGradient(g, e.ClipRectangle, ControlPaint.Light(_gradientStartColor), _gradientMiddleColor, 0);
                // A checked fill runs top to bottom from very light tints of CheckedColor (Lime
                // unless changed) to plain CheckedColor from mid-height down. An unchecked fill
                // uses the palette colours with the lower half darkened.
                BorderBlendGradient(g, rectBorder, ControlPaint.Light(_gradientStartColor), _gradientEndColor, _gradientMiddleColor, 90);
                //fill
                if (Checked)
                    FillBlendGradient(g, rectArea, ControlPaint.LightLight(CheckedColor), CheckedColor, ControlPaint.Light(CheckedColor), 90, true);
                else
                    FillBlendGradient(g, rectArea, ControlPaint.Light(_gradientStartColor), _gradientEndColor, _gradientMiddleColor, 90);
                //結果をもとに戻す
                System.Drawing.Drawing2D.GraphicsState state = g.Save();

                // Antialiasing and ClearType text apply only when the palette does not use system
                // colours. The state saved just before is restored at the end, so these settings
                // do not carry over to later drawing on the same Graphics.
                if (KryptonManager.CurrentGlobalPalette != null && !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
                {
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                }


                System.Drawing.Drawing2D.ColorBlend colorblend = null;
                Color borderColor;

                // While the pointer is over the triangle, it uses the checked-gradient colours. On
                // a checked button the start and middle colours are swapped relative to the
                // unchecked case.
                if (IsMenuCheckButton)
                {
                    if (_mouseOpenMenuHover)
                        colorblend = GetCircleBlend(_gradientCheckStartColor, _gradientCheckMiddleColor);
                    else
                        if (Checked)
                            colorblend = GetCircleBlend(_gradientMiddleColor, _gradientStartColor);
                        else
                            colorblend = GetCircleBlend(_gradientStartColor, _gradientMiddleColor);

                    // GetCircleBlend returns three stops, so Colors[0] and Colors[2] are its two
                    // ends. The brush runs top to bottom over menuRect, dark at both ends and
                    // lighter in the middle.
                    using (LinearGradientBrush borderBrush = new LinearGradientBrush(menuRect,
                                                                                  colorblend.Colors[0],
                                                                                  colorblend.Colors[2],
                                                                                  90.0f))
                    {
                        borderBrush.InterpolationColors = colorblend;
                        g.FillPolygon(borderBrush, menuRectTriangle);
                    }
                }

                colorblend = null;
                // Text colour priority: the disabled colour first, then the checked-gradient start
                // colour while hovering outside the triangle, then a darkened end colour when
                // checked, else the palette text colour. Hovering over the triangle of a checked
                // button therefore gives the checked colour.
                borderColor = textColor;
                if (!Enabled)
                    borderColor = disabledColor;
                else
                    if (!_mouseOpenMenuHover && _mouseHover)
                        borderColor = _gradientCheckStartColor;
                    else
                        if (Checked)
                            borderColor = ControlPaint.Dark(_gradientEndColor);


                if (!String.IsNullOrEmpty(Text) && Font != null)
                {
                    using (SolidBrush brush = new SolidBrush(borderColor))
                    {
                        using (StringFormat sf = new StringFormat())
                        {
                            sf.Alignment = StringAlignment.Center;
                            sf.LineAlignment = StringAlignment.Center;
                            // A new Font built from the control's font values is used and disposed
                            // within this paint, and the text is centred in rectArea.
                            using (Font f = new Font(Font.FontFamily, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont))
                            {
                                g.DrawString(Text, f, brush, rectArea, sf);
                            }
                        }
                    }
                }


                // Restores the graphics settings saved before the triangle and text were drawn.
                if (g != null) if (state != null) g.Restore(state);

                g = null;
                state = null;

            }
            catch { base.OnPaint(e); }
        }

        /// <summary>
        /// Only a change from unchecked to checked can be cancelled: either for a press recorded
        /// inside menuRect, or for any menu button whose Tag is null. Unchecking is never blocked
        /// here.
        /// </summary>
        protected override void OnCheckedChanging(CancelEventArgs e)
        {
            if (!Checked)
            {
                // The flag is cleared only on this path or by the next mouse down.
                if (_openMenuClick || (IsMenuCheckButton && Tag == null))
                {
                    e.Cancel = true;
                    _openMenuClick = false;

                    return;
                }
            }

            base.OnCheckedChanging(e);
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {

            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Example for a 40 by 40 button: _radius is 36 / 12 = 3. When checked, the border covers
        /// 0,0,40,40, the fill 2,2,36,36, and the triangle points are (26,29), (36,29) and (31,36).
        /// When unchecked, the border is 40 by 37, the fill is 2,1,36,34, and the triangle sits 4
        /// pixels higher. menuRect is always 16 by 16, starting at Width - 16.
        /// </summary>
        private void ReCalcCheckedButton()
        {

            _radius = (Width - 4) / 12;

            if (Checked)
            {
                rectBorder = new Rectangle(0, 0, Width, Height);
                rectArea = new Rectangle(2, 2, Width - 4, Height - 4);

                menuRectTriangle = new Point[] { new Point(Width - 14, Height - 11), new Point(Width - 4, Height - 11), new Point(Width - 9, Height - 4) };
                menuRect = new Rectangle(new Point(Width - 16, Height - 12), new Size(16, 16));
            }
            else
            {
                rectBorder = new Rectangle(0, 0, Width, Height - _radius);
                rectArea = new Rectangle(2, 1, Width - 4, Height - 6);

                menuRectTriangle = new Point[] { new Point(Width - 14, Height - 15), new Point(Width - 4, Height - 15), new Point(Width - 9, Height - 8) };
                menuRect = new Rectangle(new Point(Width - 16, Height - 16), new Size(16, 16));
            }
        }

        /// <summary>
        /// Reads every colour and the font from the current global palette and repaints; with no
        /// palette it returns early and keeps the previous values. The enabled and disabled states
        /// differ only in the start colour, which gets ControlPaint.DarkDark when disabled.
        /// </summary>
        private void InitColors()
        {
            IPalette _palette;
            _palette = KryptonManager.CurrentGlobalPalette;

            if (_palette == null) return;

            if (!Enabled)
            {
                _gradientStartColor = ControlPaint.DarkDark(_palette.GetBackColor1(PaletteBackStyle.ButtonCommon, PaletteState.Normal));
                _gradientEndColor = _palette.ColorTable.OverflowButtonGradientEnd;
                _gradientMiddleColor = _palette.GetBackColor1(PaletteBackStyle.ButtonListItem, PaletteState.Normal);
            }
            else
            {
                _gradientStartColor = _palette.GetBackColor1(PaletteBackStyle.ButtonCommon, PaletteState.Normal);
                _gradientEndColor = _palette.ColorTable.OverflowButtonGradientEnd;
                _gradientMiddleColor = _palette.GetBackColor1(PaletteBackStyle.ButtonListItem, PaletteState.Normal);
            }

            _gradientCheckStartColor = _palette.ColorTable.ButtonCheckedGradientBegin;
            _gradientCheckEndColor = _palette.ColorTable.ButtonCheckedGradientEnd;
            _gradientCheckMiddleColor = _palette.ColorTable.ButtonCheckedGradientMiddle;


            textColor = _palette.GetContentShortTextColor1(PaletteContentStyle.ItemGalleryText, PaletteState.Normal);
            disabledColor = _palette.GetContentShortTextColor1(PaletteContentStyle.ItemGalleryText, PaletteState.Disabled);
            // Font is replaced on every palette or enabled change, so a font set on the control
            // elsewhere lasts only until then.
            Font = _palette.GetContentShortTextFont(PaletteContentStyle.HeaderForm, PaletteState.Normal);


            _palette = null;

            Invalidate();
        }


        /// <summary>
        /// GetRectChecked and GetRectBlend produce the same five stops, with a sharp step between
        /// 45% and 46%. They differ only in the last stop, which GetRectChecked leaves as DarkColor
        /// and GetRectBlend darkens.
        /// </summary>
        private ColorBlend GetRectChecked(Color LightColor, Color DarkColor, Color MiddleColor)
        {
            ColorBlend colorblend = new ColorBlend(5);

            colorblend.Positions[0] = 0.0f;
            colorblend.Colors[0] = ControlPaint.Light(LightColor);

            colorblend.Positions[1] = 0.4f;
            colorblend.Colors[1] = ControlPaint.Light(LightColor);

            colorblend.Positions[2] = 0.45f;
            colorblend.Colors[2] = ControlPaint.Dark(MiddleColor);

            colorblend.Positions[3] = 0.46f;
            colorblend.Colors[3] = MiddleColor;

            colorblend.Positions[4] = 1f;
            colorblend.Colors[4] = DarkColor;

            return colorblend;
        }

        private ColorBlend GetRectBlend(Color LightColor, Color DarkColor, Color MiddleColor)
        {
            ColorBlend colorblend = new ColorBlend(5);

            colorblend.Positions[0] = 0.0f;
            colorblend.Colors[0] = ControlPaint.Light(LightColor);

            colorblend.Positions[1] = 0.4f;
            colorblend.Colors[1] = ControlPaint.Light(LightColor);

            colorblend.Positions[2] = 0.45f;
            colorblend.Colors[2] = ControlPaint.Dark(MiddleColor);

            colorblend.Positions[3] = 0.46f;
            colorblend.Colors[3] = MiddleColor;

            colorblend.Positions[4] = 1f;
            colorblend.Colors[4] = ControlPaint.Dark(DarkColor);

            return colorblend;
        }

        /// <summary>
        /// Three stops, with DarkColor at both ends and a lightened MiddleColor at the centre, give
        /// a symmetric highlight across the triangle.
        /// </summary>
        private ColorBlend GetCircleBlend(Color DarkColor, Color MiddleColor)
        {
            ColorBlend colorblend = new ColorBlend(3);
            colorblend.Positions[0] = 0.0f;
            colorblend.Colors[0] = DarkColor;

            colorblend.Positions[1] = 0.5f;
            colorblend.Colors[1] = ControlPaint.Light(MiddleColor);

            colorblend.Positions[2] = 1f;
            colorblend.Colors[2] = DarkColor;

            return colorblend;
        }

        /// <summary>
        /// Picks the five-stop blend by Checked state and fills the given path with it. The brush
        /// endpoints are Colors[0] and Colors[4], so both blends must keep exactly five stops.
        /// </summary>
        private void DrawBlendGradient(Graphics g, Rectangle rect, GraphicsPath gp, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            if (g == null) return;

            ColorBlend colorblend = null;

            if (Checked)
                colorblend = GetRectChecked(LightColor, DarkColor, MiddleColor);
            else
                colorblend = GetRectBlend(LightColor, DarkColor, MiddleColor);

            //fill
            using (LinearGradientBrush fillBrush = new LinearGradientBrush(rect,
                                                                           colorblend.Colors[0],
                                                                           colorblend.Colors[4],
                                                                           Angle))
            {
                // InterpolationColors replaces the brush's two endpoint colours; GDI+ requires the
                // first position to be 0 and the last to be 1, as every blend in this class has.
                fillBrush.InterpolationColors = colorblend;
                g.FillPath(fillBrush, gp);
            }
            colorblend = null;
        }

        /// <summary>
        /// Six stops give two bands. The top half goes dark to light, with a sharp drop back to
        /// dark at 50%; the lower half runs dark through the middle colour and back to dark.
        /// Checked buttons get this gradient as a solid rectangle and unchecked ones as a 4-pixel
        /// outline.
        /// </summary>
        private void BorderBlendGradient(Graphics g, Rectangle rect, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            if (g == null) return;

            //border
            ColorBlend colorblend = new ColorBlend(6);

            colorblend.Positions[0] = 0.0f;
            colorblend.Colors[0] = DarkColor;

            colorblend.Positions[1] = 0.35f;
            colorblend.Colors[1] = LightColor;

            colorblend.Positions[2] = 0.45f;
            colorblend.Colors[2] = ControlPaint.Light(LightColor);

            colorblend.Positions[3] = 0.5f;
            colorblend.Colors[3] = DarkColor;

            colorblend.Positions[4] = 0.9f;
            colorblend.Colors[4] = MiddleColor;

            colorblend.Positions[5] = 1f;
            colorblend.Colors[5] = DarkColor;


            //draw border
            using (LinearGradientBrush borderBrush = new LinearGradientBrush(rect,
                                                                          colorblend.Colors[0],
                                                                          colorblend.Colors[5],
                                                                          Angle))
            {
                borderBrush.InterpolationColors = colorblend;
                if (Checked)
                    g.FillRectangle(borderBrush, rect);
                else
                {
                    // The pen takes its colour from the gradient brush. A 4-pixel pen is centred
                    // on the rectangle edge, so 2 pixels of the top and left edges fall inside the
                    // control.
                    using (Pen pen = new Pen(colorblend.Colors[0], 4))
                    {
                        pen.Brush = borderBrush;
                        g.DrawRectangle(pen, new Rectangle(rect.X, rect.Y, rect.Width, Height));
                    }
                }
            }
            colorblend = null;


        }

        /// <summary>
        /// With bLight, the top two stops are lightened and the dark stops kept as given; without
        /// it, the top stops are kept and both dark stops darkened. Either way, the colour steps
        /// sharply between 45% and 50% of the height.
        /// </summary>
        private void FillBlendGradient(Graphics g, Rectangle rect, Color LightColor, Color DarkColor, Color MiddleColor, float Angle, bool bLight)
        {
            if (g == null) return;

            ColorBlend colorblend = new ColorBlend(4);

            colorblend.Positions[0] = 0.0f;
            if (bLight)
                colorblend.Colors[0] = ControlPaint.Light(LightColor);
            else
                colorblend.Colors[0] = LightColor;


            colorblend.Positions[1] = 0.45f;
            if (bLight)
                colorblend.Colors[1] = ControlPaint.Light(MiddleColor);
            else
                colorblend.Colors[1] = MiddleColor;


            colorblend.Positions[2] = 0.5f;
            if (bLight)
                colorblend.Colors[2] = DarkColor;
            else
                colorblend.Colors[2] = ControlPaint.Dark(DarkColor);

            colorblend.Positions[3] = 1f;
            if (bLight)
                colorblend.Colors[3] = DarkColor;
            else
                colorblend.Colors[3] = ControlPaint.Dark(DarkColor);



            //draw fill
            using (LinearGradientBrush fillBrush = new LinearGradientBrush(rect,
                                                                           colorblend.Colors[0],
                                                                           colorblend.Colors[3],
                                                                           Angle))
            {
                fillBrush.InterpolationColors = colorblend;
                g.FillRectangle(fillBrush, rect);
            }
            colorblend = null;
        }

        /// <summary>
        /// Unchecked-state overload: keeps the given light colours and darkens the lower half.
        /// </summary>
        private void FillBlendGradient(Graphics g, Rectangle rect, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            FillBlendGradient(g, rect, LightColor, DarkColor, MiddleColor, Angle, false);
        }

        /// <summary>
        /// A symmetric four-stop blend, with LightColor at both ends and DarkColor flat between 45%
        /// and 55%.
        /// </summary>
        private void BackBlendGradient(Graphics g, Rectangle rect, Color LightColor, Color DarkColor, float Angle)
        {
            if (g == null) return;

            ColorBlend colorblend = new ColorBlend(4);

            colorblend.Positions[0] = 0.0f;
            colorblend.Colors[0] = LightColor;


            colorblend.Positions[1] = 0.45f;
            colorblend.Colors[1] = DarkColor;

            colorblend.Positions[2] = 0.55f;
            colorblend.Colors[2] = DarkColor;


            colorblend.Positions[3] = 1f;
            colorblend.Colors[3] = LightColor;



            //draw fill
            using (LinearGradientBrush fillBrush = new LinearGradientBrush(rect,
                                                                           colorblend.Colors[0],
                                                                           colorblend.Colors[3],
                                                                           Angle))
            {
                fillBrush.InterpolationColors = colorblend;
                g.FillRectangle(fillBrush, rect);
            }

            colorblend = null;
        }





    }
}

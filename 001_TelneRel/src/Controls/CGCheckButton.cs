/*
 * Draws a square (or, with IsVariableSize, free-sized) Krypton check button by hand: a
 * rounded-rectangle gradient background, three concentric circles, a centred caption, and two
 * optional hot zones, a menu glyph in the lower-right corner and an image in the upper-right.
 * ResizeControls derives every rectangle from the control size, InitColors pulls all colours and
 * the font from the current global Krypton palette, and OnPaint combines both with the hover,
 * drag, press and checked flags kept by the mouse and drag overrides. Presses on the menu or image
 * zone raise OnMenuOpenClick or OnImageClick and are kept from checking the button through OnClick
 * and OnCheckedChanging.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using ComponentFactory.Krypton.Toolkit;
using ComponentFactory.Krypton.Navigator;

namespace TelneRel.Controls
{
    public class CGCheckButton : KryptonCheckButton
    {
        public delegate void OnMenuOpenClickEventHandler(CGCheckButton sender);

        /// <summary>
        /// Raised from OnMouseClick when an active menu button is clicked inside menuRect; that
        /// click does not reach base.OnMouseClick.
        /// </summary>
        public event OnMenuOpenClickEventHandler OnMenuOpenClick;
        /// <summary>
        /// Raised when an active button with a visible image is clicked inside imageRect, unless
        /// the click also lies in menuRect, which is tested first.
        /// </summary>
        public event OnMenuOpenClickEventHandler OnImageClick;
        /// <summary>
        /// Raised from OnMouseHover when the last tracked pointer position lies inside imageRect
        /// while the image is visible.
        /// </summary>
        public event EventHandler OnImageMouseHover;

        /// <summary>
        /// Outline colour for the unchecked background; checked buttons derive their outline from
        /// the selection colours instead.
        /// </summary>
        private Color borderColor;

        /// <summary>
        /// Layout rectangles in client coordinates, recomputed by ResizeControls; OnPaint draws
        /// into them and the mouse overrides hit-test menuRect and imageRect. menuRect is the
        /// clickable menu zone and is larger than menuPaintRect, where the glyph is drawn.
        /// </summary>
        private Rectangle rectArea = new Rectangle();
        private Rectangle rectText = new Rectangle();
        private Rectangle externalRectCircle = new Rectangle();
        private Rectangle centerRectCircle = new Rectangle();
        private Rectangle internalRectCircle = new Rectangle();
        private Rectangle menuPaintRect = new Rectangle();
        private Rectangle menuRect = new Rectangle();
        private Rectangle imageRect = new Rectangle();

        /// <summary>
        /// Interaction flags set by the mouse and drag overrides and read by OnPaint to pick
        /// colours and images; OnMouseLeave clears the hover and press flags together.
        /// </summary>
        private bool _mouseHover = false;
        private bool _dragOver = false;
        private bool _mouseOpenMenuHover = false;
        private bool _imageMouseHover = false;
        /// <summary>
        /// _openMenuClick and _imageMouseClick record on mouse down whether the press began in the
        /// menu or image zone, so OnClick and OnCheckedChanging can suppress the normal handling.
        /// </summary>
        private bool _openMenuClick = false;
        private bool _imageMouseClick = false;
        private bool _imageMousePressed = false;
        /// <summary>
        /// Size of the corner arcs of the background path; ResizeControls sets it to a sixth of the
        /// drawable width.
        /// </summary>
        private int _radius = 5;
        private bool _active = false;

        /// <summary>
        /// Last pointer position while hovering, Point.Empty after leaving; OnMouseHover treats
        /// Empty as no known position.
        /// </summary>
        private Point _mousePointer = Point.Empty;
        /// <summary>
        /// Starting colours used until InitColors finds a global palette; the Check set colours
        /// checked states and highlights, the other set the normal background.
        /// </summary>
        private Color _gradientCheckStartColor = Color.White;
        private Color _gradientCheckEndColor = Color.Gray;
        private Color _gradientCheckMiddleColor = Color.LightGray;
        private Color _gradientStartColor = Color.White;
        private Color _gradientEndColor = Color.Gray;
        private Color _gradientMiddleColor = Color.LightGray;
        private Color textColor;
        private Color disabledColor;
        /// <summary>
        /// Any non-null value makes the image zone visible, provided the button is also active and
        /// enabled.
        /// </summary>
        private object imageTag;

        /// <summary>
        /// When false, ResizeControls forces Height to equal Width.
        /// </summary>
        public bool IsVariableSize { get; set; }

        [Browsable(false)]
        public bool IsMenuCheckButton
        {
            // A button is a menu button exactly when MenuImageNormal is set; that alone enables
            // hit-testing and click events for the menu zone.
            get { return MenuImageNormal != null; }
        }

        [DefaultValue(null),
        RefreshProperties(RefreshProperties.All)]
        public Image MenuImageDisabled { get; set; }

        /// <summary>
        /// Menu images are disposed together with the control, so an Image assigned here is
        /// disposed even if other code still uses it.
        /// </summary>
        [DefaultValue(null),
        RefreshProperties(RefreshProperties.All)]
        public Image MenuImageNormal { get; set; }

        [DefaultValue(null),
        RefreshProperties(RefreshProperties.All)]
        public Image MenuImagePressed { get; set; }

        [DefaultValue(null),
        RefreshProperties(RefreshProperties.All)]
        public Image MenuImageTracking { get; set; }

        /// <summary>
        /// When true, checked backgrounds and outlines use AlternativeSelectionColor and its
        /// ControlPaint lightened and darkened variants instead of the palette's checked gradient.
        /// </summary>
        public bool IsAlternative { get; set; }

        public Color AlternativeSelectionColor { get; set; }

        /// <summary>
        /// Skips the three concentric circles in OnPaint; background, glyphs and caption are still
        /// drawn.
        /// </summary>
        public bool HideLayoutCircles { get; set; }

        public double ClickedDateTime { get; set; }

        /// <summary>
        /// Kept equal to imageTag != null &amp;&amp; active &amp;&amp; Enabled by the Active
        /// setter, the ImageTag setter and OnEnabledChanged.
        /// </summary>
        public bool ImageVisible { get; private set; }

        /// <summary>
        /// An inactive button ignores clicks, draws its caption in the disabled colour and gets
        /// lightened background colours from InitColors.
        /// </summary>
        public bool Active
        {
            get { return _active; }
            set
            {
                if (_active == value) return;
                _active = value;
                // The palette colours depend on the active state, so they are refreshed before the
                // repaint.
                InitColors();
                ImageVisible = imageTag != null && _active && Enabled;
                Invalidate();
            }
        }

        public object ImageTag
        {
            get { return imageTag; }
            set
            {
                // The operands are typed object, so this compares references; an equal but
                // distinct object still counts as a change.
                if (imageTag == value) return;
                imageTag = value;
                ImageVisible = imageTag != null && _active && Enabled;
                Invalidate();
            }
        }

        public CGCheckButton()
        {
            // Double buffering and painting only in WM_PAINT reduce flicker from the layered
            // fills; ResizeRedraw repaints on every size change, and transparency lets the parent
            // show through the rounded corners.
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            UpdateStyles();

            // With IsVariableSize false, Height follows Width on each resize, so the 20x20 start
            // size stays square.
            MinimumSize = new System.Drawing.Size(10, 10);
            BackColor = Color.Transparent;
            Size = new System.Drawing.Size(20, 20);
            // ResizeControls recomputes _radius as a sixth of the width, so this value only lasts
            // until the next resize or handle creation.
            _radius = rectArea.Width / 4;
            // This static event holds a reference to the control. It is removed in Dispose and
            // in the finalizer.
            KryptonManager.GlobalPaletteChanged += new System.EventHandler(KryptonManager_GlobalPaletteChanged);
            // InitColors leaves the starting colours in place when no global palette exists;
            // CreateHandle calls it again.
            InitColors();
        }

        ~CGCheckButton()
        {
            KryptonManager.GlobalPaletteChanged -= new EventHandler(KryptonManager_GlobalPaletteChanged);
        }

        #region INITS
        /// <summary>
        /// Enabled feeds into the colours, ImageVisible and the caption colour, so all three are
        /// refreshed.
        /// </summary>
        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            InitColors();
            ImageVisible = imageTag != null && _active && Enabled;
            Invalidate();
        }

        protected override void OnGlobalPaletteChanged(object sender, EventArgs e)
        {
            base.OnGlobalPaletteChanged(sender, e);
            InitColors();
        }

        /// <summary>
        /// Running InitColors and ResizeControls once the window exists gives the first paint
        /// palette colours and real layout rectangles.
        /// </summary>
        protected override void CreateHandle()
        {
            base.CreateHandle();
            InitColors();
            ResizeControls();
        }
        #endregion

        #region EVENTS
        protected override void OnDragEnter(DragEventArgs drgevent)
        {
            base.OnDragEnter(drgevent);
            _dragOver = true;
            Invalidate();
        }

        protected override void OnDragLeave(EventArgs e)
        {
            base.OnDragLeave(e);
            _dragOver = false;
            Invalidate();
        }

        /// <summary>
        /// Only sets the flag; OnDragEnter has already invalidated, so repeated drag-over messages
        /// cause no extra repaints.
        /// </summary>
        protected override void OnDragOver(DragEventArgs drgevent)
        {
            base.OnDragOver(drgevent);
            _dragOver = true;
        }

        protected override void OnDragDrop(DragEventArgs drgevent)
        {
            base.OnDragDrop(drgevent);
            _dragOver = false;
            Invalidate();
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            _mouseHover = true;
            Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            // Hover flags are updated only after OnMouseEnter set _mouseHover; each move repaints
            // so the glyphs switch between normal and hover images.
            if (_mouseHover)
            { 
                _mousePointer = e.Location;
                if (IsMenuCheckButton)
                {
                    if (menuRect.Contains(_mousePointer)) _mouseOpenMenuHover = true;
                    else _mouseOpenMenuHover = false;
                }
                if (ImageVisible)
                {
                    if (imageRect.Contains(_mousePointer)) _imageMouseHover = true;
                    else _imageMouseHover = false;
                }
                Invalidate();
            }
            base.OnMouseMove(e);
        }

        protected override void OnMouseLeave(System.EventArgs e)
        {
            base.OnMouseLeave(e);
            // Clearing _mousePointer to Empty makes a later OnMouseHover do nothing until the
            // pointer moves again.
            _mouseHover = false;
            _mousePointer = Point.Empty;
            _mouseOpenMenuHover = false;
            _imageMouseHover = false;
            _imageMousePressed = false;
            Invalidate();
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            // Inactive buttons swallow the click entirely. The menu zone is tested first, so where
            // menuRect and imageRect overlap the menu event wins; only clicks outside both zones
            // reach base.OnMouseClick.
            if (!_active) return;

            if (IsMenuCheckButton && menuRect.Contains(e.Location))
            {
                if (OnMenuOpenClick != null) OnMenuOpenClick(this);
            }
            else if (ImageVisible && imageRect.Contains(e.Location))
            {
                if (OnImageClick != null) OnImageClick(this);
            }
            else
            {
                base.OnMouseClick(e);
            }
        }

        protected override void OnMouseHover(EventArgs e)
        {
            // Point.Empty equals (0,0), so a hover whose last position was the top-left pixel is
            // also ignored.
            if (_mousePointer.IsEmpty) return;
            if (ImageVisible && imageRect.Contains(_mousePointer))
            { 
                if (OnImageMouseHover != null) OnImageMouseHover(this, e);
            }
            else
            {
                base.OnMouseHover(e);
            }
        }

        protected override void OnClick(EventArgs e)
        {
            if (!_active) return;
            // The empty branches swallow the click: when the mouse-down began in the menu or image
            // zone, base.OnClick is skipped.
            if (IsMenuCheckButton && _openMenuClick)
            {
            }
            else if (ImageVisible && _imageMouseClick)
            {
            }
            else
            { 
                base.OnClick(e);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            // Records which zone the press began in; OnClick, OnCheckedChanging and OnPaint read
            // these flags.
            if (IsMenuCheckButton) _openMenuClick = menuRect.Contains(e.Location);
            else _openMenuClick = false;
            if (ImageVisible) _imageMouseClick = imageRect.Contains(e.Location);
            else _imageMouseClick = false;
            _imageMousePressed = _imageMouseClick;
            base.OnMouseDown(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            // _openMenuClick is cleared here, but _imageMouseClick stays set until
            // OnCheckedChanging consumes it or the next mouse down overwrites it.
            _openMenuClick = false;
            _imageMousePressed = false;
            base.OnMouseUp(e);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            ResizeControls();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Paints in layers: background path, circles, menu glyph, image, caption; later layers
            // cover earlier ones. An exception falls back to base.OnPaint, and the finally block
            // restores the saved Graphics state so the changed rendering hints do not persist.
            if (e == null || e.Graphics == null) return;
            Graphics g = e.Graphics;
            GraphicsState gInit = g.Save();
            try
            { 
                // Antialiasing and ClearType are switched on only when the palette does not use
                // system colours.
                if (KryptonManager.CurrentGlobalPalette != null 
                    && !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
                {
                    g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;
                    g.SmoothingMode = SmoothingMode.AntiAlias;
                }
                // Builds a rounded rectangle around rectArea: edges inset by _radius joined by
                // quarter arcs in squares _radius on a side. At 60x60, rectArea is 0,0,59,59 and
                // _radius 9, so the top edge runs from x=9 to x=50 and the top-right arc sits in
                // the square from (50,0) to (59,9).
                using (GraphicsPath gpRect = new GraphicsPath())
                {
                    gpRect.AddLine(rectArea.X + _radius, rectArea.Y, 
                        rectArea.X + rectArea.Width - _radius, rectArea.Y);
                    gpRect.AddArc(rectArea.X + rectArea.Width - _radius, rectArea.Y, 
                        _radius, _radius, 270, 90);
                    gpRect.AddLine(rectArea.X + rectArea.Width, rectArea.Y + _radius, 
                        rectArea.X + rectArea.Width, rectArea.Y + rectArea.Height - _radius);
                    gpRect.AddArc(rectArea.X + rectArea.Width - _radius, 
                        rectArea.Y + rectArea.Height - _radius, _radius, _radius, 0, 90);
                    gpRect.AddLine(rectArea.X + rectArea.Width - _radius, 
                        rectArea.Y + rectArea.Height, rectArea.X + _radius, rectArea.Y + rectArea.Height);
                    gpRect.AddArc(rectArea.X, rectArea.Y + rectArea.Height - _radius, 
                        _radius, _radius, 90, 90);
                    gpRect.AddLine(rectArea.X, rectArea.Y + rectArea.Height - _radius, 
                        rectArea.X, rectArea.Y + _radius);
                    gpRect.AddArc(rectArea.X, rectArea.Y, _radius, _radius, 180, 90);
                    gpRect.CloseFigure();
                    // The angle 90 makes each background gradient run top to bottom; with
                    // IsAlternative the checked fill uses the alternative colour and its lightened
                    // and darkened variants.
                    if (Checked)
                    {
                        if (IsAlternative)
                            DrawBlendGradient(g, rectArea, gpRect, AlternativeSelectionColor,
                                ControlPaint.Light(AlternativeSelectionColor), 
                                ControlPaint.Dark(AlternativeSelectionColor), 90);
                        else
                            DrawBlendGradient(g, rectArea, gpRect, _gradientCheckStartColor,
                                _gradientCheckMiddleColor, _gradientCheckEndColor, 90);
                    }
                    else DrawBlendGradient(g, rectArea, gpRect, _gradientStartColor,
                        _gradientEndColor, _gradientMiddleColor, 90);
                    // Unchecked buttons use the palette border; checked ones a darkened selection
                    // colour.
                    Color borderPenColor = borderColor;
                    if (Checked)
                        if (IsAlternative)
                            borderPenColor = ControlPaint.Dark(AlternativeSelectionColor);
                        else
                            borderPenColor = ControlPaint.Dark(_gradientCheckEndColor);
                    using (Pen pn = new Pen(borderPenColor))
                    {
                        g.DrawPath(pn, gpRect);
                    }
                }
                ColorBlend clrBlend = null;
                if (!HideLayoutCircles)
                {
                    // The outer circle gets a vertical gradient from the darkened end colour to
                    // the start colour, with a brush rectangle 2 pixels larger than the circle.
                    using (LinearGradientBrush fillReflect = new LinearGradientBrush(
                        new Rectangle(externalRectCircle.X, externalRectCircle.Y,
                            externalRectCircle.Width + 2, externalRectCircle.Height + 2),
                        ControlPaint.Dark(_gradientEndColor), _gradientStartColor, LinearGradientMode.Vertical))
                    {
                        g.FillEllipse(fillReflect, externalRectCircle);
                    }

                    // && binds tighter than ||, so _dragOver alone selects the checked centre
                    // colours, even on an inactive button; otherwise the button must be active,
                    // hovered or checked, with the pointer neither on the menu zone nor on or
                    // pressing the image.
                    if (_active && !_mouseOpenMenuHover && (_mouseHover || Checked)
                        && !_imageMousePressed && !_imageMouseHover || _dragOver)
                        clrBlend = GetCircleBlend(_gradientCheckStartColor, _gradientCheckMiddleColor);
                    else
                        clrBlend = GetCircleBlend(_gradientEndColor, _gradientMiddleColor);
                    using (LinearGradientBrush fillCenter = new LinearGradientBrush(
                        rectArea, clrBlend.Colors[0], clrBlend.Colors[2], 45))
                    {
                        fillCenter.InterpolationColors = clrBlend;
                        g.FillEllipse(fillCenter, centerRectCircle);
                    }

                    // The inner circle always uses the normal five-stop blend, whatever the
                    // checked state.
                    clrBlend = GetRectBlend(_gradientStartColor, _gradientEndColor, _gradientMiddleColor);
                    using (LinearGradientBrush fillWhite = new LinearGradientBrush(
                        rectArea, clrBlend.Colors[0], clrBlend.Colors[4], 90))
                    {
                        fillWhite.InterpolationColors = clrBlend;
                        g.FillEllipse(fillWhite, internalRectCircle);
                    }
                }

                clrBlend = null;
                if (MenuImageNormal != null)
                {
                    // Order: inactive or disabled shows the tracking image, menu-zone hover the
                    // pressed image, checked the tracking image, otherwise the normal image; each
                    // step is skipped when its image is null.
                    if ((!_active || !Enabled) && MenuImageTracking != null)
                        g.DrawImage(MenuImageTracking, menuPaintRect);
                    else if (_mouseOpenMenuHover && MenuImagePressed != null)
                        g.DrawImage(MenuImagePressed, menuPaintRect);
                    else if (Checked && MenuImageTracking != null)
                        g.DrawImage(MenuImageTracking, menuPaintRect);
                    else
                        g.DrawImage(MenuImageNormal, menuPaintRect);
                }
                if (ImageVisible)
                {
                    // The image comes from the base button's Values: pressed state image, then
                    // tracking state image, then the plain image; if none applies nothing is
                    // drawn.
                    if (_imageMousePressed && Values.ImageStates.ImagePressed != null)
                        g.DrawImage(Values.ImageStates.ImagePressed, imageRect);
                    else if (_imageMouseHover && Values.ImageStates.ImageTracking != null)
                        g.DrawImage(Values.ImageStates.ImageTracking, imageRect);
                    else if (Values.Image != null)
                        g.DrawImage(Values.Image, imageRect);
                }

                Color textPaint = textColor;
                // Same highlight condition as the centre circle, except that inactive or disabled
                // is tested first and always shows disabledColor, even while dragging.
                if (!_active || !Enabled) textPaint = disabledColor;
                else if (!_mouseOpenMenuHover && (_mouseHover || Checked) 
                    && !_imageMousePressed && !_imageMouseHover || _dragOver) textPaint = _gradientCheckStartColor;
                if (!String.IsNullOrEmpty(Text) && Font != null)
                {
                    using (SolidBrush tBrush = new SolidBrush(textPaint))
                    {
                        using (StringFormat sf = new StringFormat())
                        {
                            sf.Alignment = StringAlignment.Center;
                            sf.LineAlignment = StringAlignment.Center;
                            // A copy of the control font is created for each paint and disposed
                            // after drawing; rectText reaches one pixel beyond every client edge.
                            using (Font f = new Font(Font.FontFamily, Font.Size, Font.Style,
                                Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont))
                            {
                                g.DrawString(Text, f, tBrush, rectText, sf);
                            }
                        }
                    }
                }
            }
            catch
            {
                base.OnPaint(e);
            }
            finally
            {
                if (g != null && gInit != null) g.Restore(gInit);
            }
            g = null;
            gInit = null;
        }

        protected override void OnCheckedChanging(CancelEventArgs e)
        {
            // Only a change away from unchecked is cancelled: a press in the menu zone, any check
            // attempt on a menu button whose Tag is null, or a press in the image zone. Each
            // cancellation clears the flags it consumed; unchecking always reaches the base
            // handler.
            if (!Checked && (_openMenuClick || (IsMenuCheckButton && Tag == null)))
            {
                e.Cancel = true;
                _openMenuClick = false;
            }
            else if (!Checked && _imageMouseClick)
            { 
                e.Cancel = true;
                _imageMouseClick = false;
                _imageMousePressed = false;
            }
            else
            {
                base.OnCheckedChanging(e);
                Invalidate();
            }
        }

        protected override void OnCheckedChanged(EventArgs e)
        {
            base.OnCheckedChanged(e);
            Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            // Menu images are disposed only on explicit disposal, not from the finalizer.
            if (disposing) 
            {
                KryptonManager.GlobalPaletteChanged -= new EventHandler(KryptonManager_GlobalPaletteChanged);
                DisposeMenuImages();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region INTERNE METHODEN
        private void KryptonManager_GlobalPaletteChanged(object sender, System.EventArgs e)
        {
            InitColors();
        }

        private void InitColors()
        {
            // Inactive or disabled buttons get ControlPaint.Light versions of the end, middle and
            // border colours; the start and checked colours match in both states. The control Font
            // is replaced by the palette label font each time this runs, overwriting any
            // caller-set Font on palette, enabled or active changes and handle creation.
            IPalette palette = KryptonManager.CurrentGlobalPalette;
            if (palette == null) return;
            if (!_active || !Enabled)
            {
                _gradientStartColor = palette.GetBackColor1(PaletteBackStyle.ControlToolTip, PaletteState.Normal);
                _gradientEndColor = System.Windows.Forms.ControlPaint.Light(palette.ColorTable.OverflowButtonGradientEnd);
                _gradientMiddleColor = System.Windows.Forms.ControlPaint.Light(palette.GetBackColor1(PaletteBackStyle.ControlRibbon, PaletteState.Normal));
                borderColor = System.Windows.Forms.ControlPaint.Light(palette.ColorTable.ToolStripBorder);
            }
            else
            {
                _gradientStartColor = palette.GetBackColor1(PaletteBackStyle.ControlToolTip, PaletteState.Normal);
                _gradientEndColor = palette.ColorTable.OverflowButtonGradientEnd;
                _gradientMiddleColor = palette.GetBackColor1(PaletteBackStyle.ControlRibbon, PaletteState.Normal);
                borderColor = palette.ColorTable.ToolStripBorder;
            }
            _gradientCheckStartColor = palette.ColorTable.ButtonCheckedGradientBegin;
            _gradientCheckEndColor = palette.ColorTable.ButtonCheckedGradientEnd;
            _gradientCheckMiddleColor = palette.ColorTable.ButtonCheckedGradientMiddle;
            textColor = palette.GetContentShortTextColor1(PaletteContentStyle.ButtonStandalone, PaletteState.Normal);
            disabledColor = palette.GetContentShortTextColor1(PaletteContentStyle.ButtonStandalone, PaletteState.Disabled);
            Font = palette.GetContentShortTextFont(PaletteContentStyle.LabelNormalControl, PaletteState.Normal);
            palette = null;
            Invalidate();
        }

        /// <summary>
        /// Five stops: lightened light colour from 0 to 0.4, darkened middle colour at 0.45 forming
        /// a thin dividing line, middle colour from 0.46, and the dark colour at 1. It differs from
        /// GetRectBlend only in that last stop, which is not darkened.
        /// </summary>
        private ColorBlend GetRectChecked(Color LightColor, Color DarkColor, Color MiddleColor)
        {
            ColorBlend normGradCaption = new ColorBlend(5);
            normGradCaption.Positions[0] = (float)(0);
            normGradCaption.Colors[0] = ControlPaint.Light(LightColor);
            normGradCaption.Positions[1] = (float)(0.4);
            normGradCaption.Colors[1] = ControlPaint.Light(LightColor);
            normGradCaption.Positions[2] = (float)(0.45);
            normGradCaption.Colors[2] = ControlPaint.Dark(MiddleColor);
            normGradCaption.Positions[3] = (float)(0.46);
            normGradCaption.Colors[3] = MiddleColor;
            normGradCaption.Positions[4] = (float)(1);
            normGradCaption.Colors[4] = DarkColor;
            return normGradCaption;
        }

        /// <summary>
        /// Same stops as GetRectChecked, but the final stop is the darkened dark colour, giving
        /// unchecked surfaces a deeper bottom.
        /// </summary>
        private ColorBlend GetRectBlend(Color LightColor, Color DarkColor, Color MiddleColor)
        {
            ColorBlend blackGradCaption = new ColorBlend(5);
            blackGradCaption.Positions[0] = (float)(0);
            blackGradCaption.Colors[0] = ControlPaint.Light(LightColor);
            blackGradCaption.Positions[1] = (float)(.4);
            blackGradCaption.Colors[1] = ControlPaint.Light(LightColor);
            blackGradCaption.Positions[2] = (float)(.45);
            blackGradCaption.Colors[2] = ControlPaint.Dark(MiddleColor);
            blackGradCaption.Positions[3] = (float)(.46);
            blackGradCaption.Colors[3] = MiddleColor;
            blackGradCaption.Positions[4] = (float)(1);
            blackGradCaption.Colors[4] = ControlPaint.Dark(DarkColor);
            return blackGradCaption;
        }

        /// <summary>
        /// Three stops: darkened dark colour at both ends and the lightened middle colour at 0.5,
        /// so the centre circle is brightest along its middle diagonal.
        /// </summary>
        private ColorBlend GetCircleBlend(Color DarkColor, Color MiddleColor)
        {
            ColorBlend whiteGradCaption = new ColorBlend(3);
            whiteGradCaption.Positions[0] = (float)(0);
            whiteGradCaption.Colors[0] = ControlPaint.Dark(DarkColor);
            whiteGradCaption.Positions[1] = (float)(0.5);
            whiteGradCaption.Colors[1] = ControlPaint.Light(MiddleColor);
            whiteGradCaption.Positions[2] = (float)(1);
            whiteGradCaption.Colors[2] = ControlPaint.Dark(DarkColor);
            return whiteGradCaption;
        }

        /// <summary>
        /// Chooses the checked or unchecked blend from Checked itself, not from the colours passed
        /// in. The brush starts with Colors[0] and Colors[4] as endpoints; InterpolationColors then
        /// replaces them with the full five-stop blend.
        /// </summary>
        private void DrawBlendGradient(Graphics g, Rectangle rect, GraphicsPath gp,
            Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            if (g == null) return;
            ColorBlend clrB = null;
            if (Checked) clrB = GetRectChecked(LightColor, DarkColor, MiddleColor);
            else clrB = GetRectBlend(LightColor, DarkColor, MiddleColor);
            using (LinearGradientBrush brRect = new LinearGradientBrush(
                rect, clrB.Colors[0], clrB.Colors[4], Angle))
            {
                brRect.InterpolationColors = clrB;
                g.FillPath(brRect, gp);
            }
            clrB = null;
        }

        private void ResizeControls()
        {
            // Example with Width 60 and IsVariableSize false: Height becomes 60, rectArea
            // 0,0,59,59, diam 39, _radius 9, steps 3, xCirc 10, yCirc 9; the circles are then 45,
            // 39 and 33 pixels wide, each inset by 3.
            if (!IsVariableSize) Height = Width;
            rectArea = new Rectangle(0, 0, Width - 1, Height - 1);
            rectText = new Rectangle(-1, -1, Width + 2, Height + 2);
            int diam = (rectArea.Width - rectArea.X) * 2 / 3;
            _radius = rectArea.Width / 6;
            // At diam 4 or less (control width up to 8) the circle, menu and image rectangles keep
            // their previous values.
            if (diam <= 4) return;
            // Ring thickness: one pixel per 12 pixels of diameter, 0 below 12.
            int steps = diam / 12;
            int xCirc = (rectArea.Width - rectArea.X) / 2 - diam / 2;
            int yCirc = (rectArea.Height - rectArea.Y) / 2 - diam / 2 - 1;

            externalRectCircle = new Rectangle(xCirc - steps, yCirc - steps, diam + (steps * 2), diam + (steps * 2));
            centerRectCircle = new Rectangle(xCirc, yCirc, diam, diam);
            internalRectCircle = new Rectangle(xCirc + steps, yCirc + steps, diam - (steps * 2), diam - (steps * 2));
            // At 60x60 menuRect is at (49,47), 19x19, reaching past the client edge, while
            // imageRect is at (46,3) and menuPaintRect at (45,45), both 13x13.
            menuRect = new Rectangle(new Point(Width - diam / 2 + steps * 2 + 2,
                Height - diam / 2 + steps * 2), new Size(diam / 2, diam / 2));
            Size menuPaintSize = new Size(diam / 3, diam / 3);
            imageRect = new Rectangle(new Point(Width - menuPaintSize.Width - 1, steps),
                menuPaintSize);
            menuPaintRect = new Rectangle(new Point(Width - menuPaintSize.Width - 2,
                Height - menuPaintSize.Height - 2), menuPaintSize);
        }

        private void DisposeMenuImages()
        {
            // Each image is disposed in its own try block, so a failure on one does not stop the
            // others; exceptions are swallowed.
            try
            {
                if (MenuImageNormal != null) MenuImageNormal.Dispose();
            }
            catch
            { }
            try
            {
                if (MenuImageDisabled != null) MenuImageDisabled.Dispose();
            }
            catch
            { }
            try
            {
                if (MenuImagePressed != null) MenuImagePressed.Dispose();
            }
            catch
            { }
            try
            {
                if (MenuImageTracking != null) MenuImageTracking.Dispose();
            }
            catch
            { }
        }
        #endregion

    }
}

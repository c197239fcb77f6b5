/*
 * A composite control that stacks an upper button panel, a header and a lower button panel, and
 * presents them as one rounded, optionally resizable widget. Most public methods take a
 * VerticalPosition and pass the call to the matching panel through GetPanel. Layout runs in
 * stages: UpdateTops stacks the parts vertically, AlignPanels and AlignPanelsToRight line the
 * panels up with the right edge, FixHeaderOffset sets the width so the header can extend past the
 * panels, and CropThis sets the control's Region to the union of the rounded outlines. During a
 * user resize, WndProc turns the grab square into a resize border, each Resize event removes the
 * crop and starts a timer, and the timer runs FullResize and raises EndResize once the left mouse
 * button is released.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

namespace TelneRel.Controls.PolyWidget {
    public partial class PolyWidget : UserControl {

        /// <summary>
        /// Win32 hit-test codes returned for WM_NCHITTEST so the system treats the grab square as a
        /// top-left or bottom-right sizing border; CUTBORDER is subtracted from the panel rounding
        /// radius when cropping.
        /// </summary>
        private const int HTTOPLEFT = 13;
        private const int HTBOTTOMRIGHT = 17;
        private const int WM_NCHITTEST = 0x84;
        private const int CUTBORDER = 1;

        /// <summary>
        /// Side of the square grab area in pixels; it is also the extra strip left below the lower
        /// panel by ResizeThis and the extra height added to the move bounds.
        /// </summary>
        private int mGrabSize = 16;
        /// <summary>
        /// How far the header reaches beyond the panels; FixHeaderOffset adds it to the control
        /// width and GetHeaderCorners passes it to the header.
        /// </summary>
        private int mHeaderProtuberance = 100;
        /// <summary>
        /// Reentrancy guard: setting Height inside ResizeThis raises Resize, which calls ResizeThis
        /// again; while set, the inner call only realigns, and PolyWidget_Resize does not start the
        /// timer.
        /// </summary>
        private bool mResizing = false;
        /// <summary>
        /// Only ever raised, to the header's minimum width, and only when the protuberance is zero.
        /// </summary>
        private int mMinWidth = 230;
        /// <summary>
        /// Created in Load, so it stays null before then and StartTimer/StopTimer skip it.
        /// </summary>
        private Timer mTimer;
        private Rectangle mMoveBounds;
        /// <summary>
        /// Updated on every Resize event.
        /// </summary>
        private DateTime mLastResize;
        /// <summary>
        /// The last non-null control passed to InglobeControl, whichever panel received it; while
        /// it is set, FixHeaderOffset always uses the wider panel.
        /// </summary>
        private Control mInglobedControl;

        /// <summary>
        /// Button events from both panels are re-raised here, with the position telling which panel
        /// the button belongs to.
        /// </summary>
        public event Delegates.OnButtonClickHandler OnButtonClick;
        public event Delegates.OnButtonMouseDownHandler OnButtonMouseDown;
        public event Delegates.OnButtonMouseEnterHandler OnButtonMouseEnter;
        public event Delegates.OnButtonMouseLeaveHandler OnButtonMouseLeave;
        public event Delegates.OnButtonClickHandler OnSpecialButtonClick;
        public event EventHandler OnHeaderDoubleClick;
        public event EventHandler EndResize;

        #region Properties handling
        /// <summary>
        /// Changing it realigns through ResizeThis; the width itself is recomputed only in
        /// FixHeaderOffset.
        /// </summary>
        public int HeaderProtuberance {
            get { return mHeaderProtuberance; }
            set {
                mHeaderProtuberance = value;
                ResizeThis();
            }
        }
        /// <summary>
        /// ResizeThis moves the lower panel below the resized header and sets the control height to
        /// match.
        /// </summary>
        public int HeaderHeight {
            get { return pnlHeader.Height; }
            set {
                pnlHeader.Height = value;
                ResizeThis();
            }
        }
        public string HeaderText {
            get { return pnlHeader.HeaderText; }
            set { pnlHeader.HeaderText = value; }
        }
        public string UpperText {
            get { return pnlHeader.UpperText; }
            set { pnlHeader.UpperText = value; }
        }
        public string LowerText {
            get { return pnlHeader.LowerText; }
            set { pnlHeader.LowerText = value; }
        }
        /// <summary>
        /// These counts feed FixHeaderOffset: with no inglobed control, a panel whose MaxButtons is
        /// 0 is left out of the width calculation.
        /// </summary>
        public int UpperButtons {
            get { return pnlUp.MaxButtons; }
            set { pnlUp.MaxButtons = value; }
        }
        public int UpperSpecialButtons {
            get { return pnlUp.MaxSpecialButtons; }
            set { pnlUp.MaxSpecialButtons = value; }
        }
        public int LowerButtons {
            get { return pnlDown.MaxButtons; }
            set { pnlDown.MaxButtons = value; }
        }
        public int LowerSpecialButtons {
            get { return pnlDown.MaxSpecialButtons; }
            set { pnlDown.MaxSpecialButtons = value; }
        }
        /// <summary>
        /// False by default; it gates the size grip painting, the hit-test override and the grab
        /// square in the crop path.
        /// </summary>
        public bool Resizable {
            get;
            set;
        }
        /// <summary>
        /// Only TopLeft is treated specially; every other value behaves as bottom-right.
        /// </summary>
        public PWEnums.Corners ResizeCorner {
            get;
            set;
        }
        public string SubHeaderText {
            get { return pnlHeader.SubHeaderText; }
            set { pnlHeader.SubHeaderText = value; }
        }
        /// <summary>
        /// Passed as the delta to the panel's SetExpandHeight whenever AlignPanels or StopTimer
        /// record the current height as the expanded height.
        /// </summary>
        public int UpperDeltaHeight {
            get;
            set;
        }
        public int LowerDeltaHeight {
            get;
            set;
        }
        #endregion

        #region Form handling
        /// <summary>
        /// InitializeComponent must run first because it creates the three parts. The counts set
        /// here replace the designer values. Both Expanded and Collapsed of each panel go to
        /// pnl_OnCollapsed, which refreshes the header icon and the crop for either change.
        /// </summary>
        public PolyWidget() {
            InitializeComponent();

            Resizable = false;
            ResizeCorner = PWEnums.Corners.BottomRight;
            ResizeRedraw = true;

            pnlHeader.SetParent(this);
            pnlHeader.Init();
            pnlHeader.OnExpanderClick += pnlHeader_OnExpanderClick;
            pnlHeader.OnDoubleClick += pnlHeader_OnDoubleClick;

            UpperButtons = 8;
            UpperSpecialButtons = 0;
            LowerButtons = 7;
            LowerSpecialButtons = 1;

            pnlUp.OnButtonClick += pnl_OnButtonClick;
            pnlUp.OnButtonMouseDown += pnl_OnButtonMouseDown;
            pnlUp.OnButtonMouseEnter += pnl_OnButtonMouseEnter;
            pnlUp.OnButtonMouseLeave += pnl_OnButtonMouseLeave;
            pnlUp.OnSpecialButtonClick += pnl_OnSpecialButtonClick;
            pnlUp.OnExpanded += pnl_OnCollapsed;
            pnlUp.OnCollapsed += pnl_OnCollapsed;

            pnlDown.OnButtonClick += pnl_OnButtonClick;
            pnlDown.OnButtonMouseDown += pnl_OnButtonMouseDown;
            pnlDown.OnButtonMouseEnter += pnl_OnButtonMouseEnter;
            pnlDown.OnButtonMouseLeave += pnl_OnButtonMouseLeave;
            pnlDown.OnSpecialButtonClick += pnl_OnSpecialButtonClick;
            pnlDown.OnExpanded += pnl_OnCollapsed;
            pnlDown.OnCollapsed += pnl_OnCollapsed;
        }

        /// <summary>
        /// The grip is painted over the base painting in the control's own BackColor, not in the
        /// panel colour set by SetBackColor.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e) {
            base.OnPaint(e);
            if (!Resizable) return;

            Rectangle grabRegion = GetGrabRegion();
            ControlPaint.DrawSizeGrip(e.Graphics, BackColor, grabRegion);
        }

        /// <summary>
        /// Base processing runs first so there is a default hit-test result to replace. LParam
        /// holds screen coordinates, x in the low 16 bits and y in the high 16 bits; the short
        /// casts keep negative coordinates, so 0x00C80064 gives (100, 200).
        /// </summary>
        protected override void WndProc(ref Message m) {
            base.WndProc(ref m);

            if (!Resizable) return;
            if (m.Msg == WM_NCHITTEST) {
                Point screenPoint = new Point((short)(m.LParam.ToInt32() & 0xFFFF), (short)(m.LParam.ToInt32() >> 16));
                Point clientPoint = PointToClient(screenPoint);
                Rectangle grabRegion = GetGrabRegion();

                if (grabRegion.Contains(clientPoint)) {
                    switch (ResizeCorner) {
                        case PWEnums.Corners.TopLeft:
                            m.Result = new IntPtr(HTTOPLEFT);
                            break;
                        default:
                            m.Result = new IntPtr(HTBOTTOMRIGHT);
                            break;
                    }
                }
            }
        }

        /// <summary>
        /// The menu title is copied from HeaderText at load time, so later header text changes do
        /// not reach the menu. The timer is created here but only started by StartTimer; it ticks
        /// every 100 ms.
        /// </summary>
        private void PolyWidget_Load(object sender, EventArgs e) {
            pnlHeader.Position = PWEnums.HorizontalPosition.Left;
            pnlUp.Position = PWEnums.VerticalPosition.Up;
            pnlDown.Position = PWEnums.VerticalPosition.Down;

            InitContextMenu();

            mTimer = new Timer();
            mTimer.Interval = 100;
            mTimer.Tick += mTimer_Tick;
        }
        #endregion

        #region Control properties setters and getters
        /// <summary>
        /// Only the three parts are recoloured; the control's own BackColor, used for the size
        /// grip, is unchanged.
        /// </summary>
        public void SetBackColor(Color color) {
            pnlUp.BackColor = color;
            pnlHeader.BackColor = color;
            pnlDown.BackColor = color;
        }

        public void SetButtonsColorStyle(PWEnums.ButtonColorStyleType style) {
            pnlUp.SetButtonsColorStyle(style);
            pnlDown.SetButtonsColorStyle(style);
        }

        /// <summary>
        /// Like every position-based method here, the position must be Up or Down; any other value
        /// makes GetPanel return null and the call throws.
        /// </summary>
        public void SetButtonText(PWEnums.VerticalPosition position, int index, string text) {
            PWPanel pnl = GetPanel(position);
            pnl.SetButtonText(index, text);
            pnl = null;
        }

        public void SetButtonText(PWEnums.VerticalPosition position, int index, string text, string toolTip) {
            PWPanel pnl = GetPanel(position);
            pnl.SetButtonText(index, text, toolTip);
            pnl = null;
        }

        public void SetButtonToolTipext(PWEnums.VerticalPosition position, int index, string toolTip) {
            PWPanel pnl = GetPanel(position);
            pnl.SetButtonToolTipext(index, toolTip);
            pnl = null;
        }

        public Control GetButton(PWEnums.VerticalPosition position, int index) {
            PWPanel pnl = GetPanel(position);
            return pnl.GetButton(index);
        }

        public ButtonProperties GetButtonProperties(PWEnums.VerticalPosition position, int index) {
            PWPanel pnl = GetPanel(position);
            return pnl.GetButtonProperties(index);
        }

        public void SetButtonProperties(PWEnums.VerticalPosition position, int index, ButtonProperties properties) {
            PWPanel pnl = GetPanel(position);
            pnl.SetButtonProperties(index, properties);
            pnl = null;
        }

        public void SetSpecialButtonText(PWEnums.VerticalPosition position, int index, string text) {
            PWPanel pnl = GetPanel(position);
            pnl.SetSpecialButtonText(index, text);
            pnl = null;
        }

        public PWEnums.Palettes GetButtonPalette(PWEnums.VerticalPosition position, int index) {
            PWPanel pnl = GetPanel(position);
            return pnl.GetButtonPalette(index);
        }

        public void SetButtonPalette(PWEnums.VerticalPosition position, int index, PWEnums.Palettes palette) {
            PWPanel pnl = GetPanel(position);
            pnl.SetButtonPalette(index, palette);
            pnl = null;
        }

        public void SetSpecialButtonPalette(PWEnums.VerticalPosition position, int index, PWEnums.Palettes palette) {
            PWPanel pnl = GetPanel(position);
            pnl.SetSpecialButtonPalette(index, palette);
            pnl = null;
        }

        public void SetSpecialButtonEnabled(PWEnums.VerticalPosition position, int index, bool enabled) {
            PWPanel pnl = GetPanel(position);
            pnl.SetSpecialButtonEnabled(index, enabled);
            pnl = null;
        }

        public int GetButtonsLimit(PWEnums.VerticalPosition position) {
            PWPanel pnl = GetPanel(position);
            return pnl.GetButtonsLimit();
        }

        public void SetButtonsLimit(PWEnums.VerticalPosition position, int value) {
            PWPanel pnl = GetPanel(position);
            pnl.SetButtonsLimit(value);
        }

        public int GetButtonsCount(PWEnums.VerticalPosition position) {
            PWPanel pnl = GetPanel(position);
            return pnl.GetButtonsCount();
        }

        /// <summary>
        /// Attaches with zero minimum height and width.
        /// </summary>
        public void InglobeControl(PWEnums.VerticalPosition position, Control control) {
            InglobeControl(position, control, 0, 0);
        }

        /// <summary>
        /// A null control is not attached and leaves mInglobedControl unchanged, but the full
        /// relayout still runs.
        /// </summary>
        public void InglobeControl(PWEnums.VerticalPosition position, Control control, int minHeight, int minWidth) {
            if (control != null) {
                mInglobedControl = control;
                PWPanel pnl = GetPanel(position);
                pnl.InglobeControl(control, minHeight, minWidth);
                pnl = null;
            }
            FullResize();
        }

        public void SetCollapsed(PWEnums.VerticalPosition position, bool value) {
            PWPanel pnl = GetPanel(position);
            if (value) pnl.Collapse();
            else pnl.Expand();
            pnl = null;
        }

        public void SetButtonEnabled(PWEnums.VerticalPosition position, int index, bool enabled) {
            PWPanel pnl = GetPanel(position);
            pnl.SetButtonEnabled(index, enabled);
            pnl = null;
        }

        public void SetMoreButtonEnabled(PWEnums.VerticalPosition position, bool enabled) {
            PWPanel pnl = GetPanel(position);
            pnl.SetMoreButtonEnabled(enabled);
            pnl = null;
        }

        /// <summary>
        /// After the panel sizes itself, the width is recomputed, the panels are right-aligned and
        /// the region rebuilt; vertical positions are not restacked here.
        /// </summary>
        public void AutoSizePanel(PWEnums.VerticalPosition position) {
            PWPanel pnl = GetPanel(position);
            pnl.AutoSizePanel();
            pnl = null;
            FixHeaderOffset();
            AlignPanelsToRight();
            CropThisAndSetMargins();
        }

        public void SetRows(PWEnums.VerticalPosition position, int rows) {
            PWPanel pnl = GetPanel(position);
            pnl.ButtonRows = rows;
            pnl = null;
        }

        public bool IsPanelCollapsed(PWEnums.VerticalPosition position) {
            PWPanel pnl = GetPanel(position);
            return pnl.IsCollapsed();
        }

        /// <summary>
        /// The stored rectangle is taken one grab-square taller; SetMoveBoundsToHeader adjusts a
        /// copy for collapsed panels each time the crop is rebuilt.
        /// </summary>
        public void SetMoveBounds(Rectangle moveBounds) {
            mMoveBounds = moveBounds;
            mMoveBounds.Height += mGrabSize;
            SetMoveBoundsToHeader();
        }

        /// <summary>
        /// The neighbours are restacked and the region rebuilt, but the control height is not
        /// changed here.
        /// </summary>
        public void SetPanelHeight(PWEnums.VerticalPosition position, int height) {
            PWPanel pnl = GetPanel(position);
            pnl.Height = height;
            UpdateTops();
            CropThisAndSetMargins();
        }

        public void SetPanelWidth(PWEnums.VerticalPosition position, int width) {
            PWPanel pnl = GetPanel(position);
            pnl.Width = width;
            UpdateTops();
            CropThisAndSetMargins();
        }

        public void SetExpandHeight(PWEnums.VerticalPosition position, int height, int delta) {
            PWPanel pnl = GetPanel(position);
            pnl.SetExpandHeight(height, delta);
        }

        /// <summary>
        /// The upper panel is asked first; null comes back only if neither panel returns a preview.
        /// </summary>
        public PictureBox GetFrmMorePreview() {
            PictureBox preview = pnlUp.GetFrmMorePreview();
            if (preview == null) preview = pnlDown.GetFrmMorePreview();
            return preview;
        }

        public Control GetPanelHeader() {
            return pnlHeader;
        }

        /// <summary>
        /// RealignRows returns the extra height the new rows need; only a positive value is
        /// applied, to both the control and the panel, so 20 turns a 64-pixel panel into 84 and the
        /// control grows by 20 as well.
        /// </summary>
        public void AutoIncreaseRows(PWEnums.VerticalPosition position) {
            PWPanel pnl = GetPanel(position);
            int difference = pnl.RealignRows();
            if (difference > 0) {
                this.Height += difference;
                SetPanelHeight(position, pnl.Height + difference);
            }
        }
        #endregion

        #region Timer
        /// <summary>
        /// While the left button is still down the user is still dragging, so the tick returns and
        /// the timer keeps running. StopTimer runs before FullResize because it may change the
        /// upper panel height that FullResize then stacks, and EndResize is raised with the timer
        /// as sender.
        /// </summary>
        private void mTimer_Tick(object sender, EventArgs e) {
            DateTime now = DateTime.Now;
            double elapsed = (now - mLastResize).TotalMilliseconds;
            if (MouseButtons == MouseButtons.Left) return;
            StopTimer();
            FullResize();
            if (EndResize != null) EndResize(sender, e);
        }
        #endregion

        /// <summary>
        /// Context menu handlers act on both panels or on the control's z-order.
        /// </summary>
        private void cmExpand_OnClick(object sender, EventArgs e) {
            ExpandAll();
        }

        private void cmCollapse_OnClick(object sender, EventArgs e) {
            CollapseAll();
        }

        private void cmBTF_OnClick(object sender, EventArgs e) {
            BringToFront();
        }

        private void cmSTB_OnClick(object sender, EventArgs e) {
            SendToBack();
        }

        /// <summary>
        /// The timer is not started during a panel expand/collapse or during an internal height
        /// change from ResizeThis. StartTimer drops the crop so the whole rectangle is visible
        /// while dragging; ResizeThis still runs on every event.
        /// </summary>
        private void PolyWidget_Resize(object sender, EventArgs e) {
            if (!pnlUp.ExpandingOrCollapsing() && !pnlDown.ExpandingOrCollapsing() && !mResizing) StartTimer();
            mLastResize = DateTime.Now;
            ResizeThis();
        }

        /// <summary>
        /// The region is rebuilt each time the control becomes visible.
        /// </summary>
        private void PolyWidget_VisibleChanged(object sender, EventArgs e) {
            if (Visible) CropThisAndSetMargins();
        }

        private void pnl_OnButtonClick(object sender, EventArgs e, PWEnums.VerticalPosition position, int index) {
            if (OnButtonClick != null) OnButtonClick(sender, e, position, index);
        }

        private void pnl_OnButtonMouseDown(object sender, MouseEventArgs e, PWEnums.VerticalPosition position, int index) {
            if (OnButtonMouseDown != null) OnButtonMouseDown(sender, e, position, index);
        }

        private void pnl_OnButtonMouseEnter(object sender, EventArgs e, PWEnums.VerticalPosition position, int index) {
            if (OnButtonMouseEnter != null) OnButtonMouseEnter(sender, e, position, index);
        }

        private void pnl_OnButtonMouseLeave(object sender, EventArgs e, PWEnums.VerticalPosition position, int index) {
            if (OnButtonMouseLeave != null) OnButtonMouseLeave(sender, e, position, index);
        }

        /// <summary>
        /// Handles both expand and collapse; a null sender skips the header icon update but the
        /// region is still rebuilt.
        /// </summary>
        private void pnl_OnCollapsed(object sender, EventArgs e, PWEnums.VerticalPosition position) {
            if (sender != null)
                SetCollapsedIcon(sender, position);
            CropThisAndSetMargins();
        }

        private void pnl_OnSpecialButtonClick(object sender, EventArgs e, PWEnums.VerticalPosition position, int index) {
            if (OnSpecialButtonClick != null) OnSpecialButtonClick(sender, e, position, index);
        }

        /// <summary>
        /// Toggles only the panel the header's expander belongs to.
        /// </summary>
        private void pnlHeader_OnExpanderClick(object sender, EventArgs e, PWEnums.VerticalPosition position) {
            PWPanel pnl = GetPanel(position);
            if (!pnl.IsCollapsed()) pnl.Collapse();
            else pnl.Expand();
            pnl = null;
        }

        /// <summary>
        /// Only the lower panel's state decides: if it is expanded both panels collapse, otherwise
        /// both expand. The event is re-raised with this control as sender.
        /// </summary>
        private void pnlHeader_OnDoubleClick(object sender, EventArgs e) {
            ExpandOrCollapseAll();
            if (OnHeaderDoubleClick != null) OnHeaderDoubleClick(this, e);
        }

        /// <summary>
        /// The first item shows the header text and has no handler; "-" is the WinForms separator
        /// item.
        /// </summary>
        private void InitContextMenu() {
            ContextMenu cm = new ContextMenu();
            cm.MenuItems.Add(HeaderText);
            cm.MenuItems.Add("-");
            cm.MenuItems.Add("Expand", new EventHandler(cmExpand_OnClick));
            cm.MenuItems.Add("Collapse", new EventHandler(cmCollapse_OnClick));
            cm.MenuItems.Add("Bring to front", new EventHandler(cmBTF_OnClick));
            cm.MenuItems.Add("Send to back", new EventHandler(cmSTB_OnClick));
            pnlHeader.ContextMenu = cm;
        }

        /// <summary>
        /// The crop is removed even when the timer has not been created yet.
        /// </summary>
        private void StartTimer() {
            UncropThis();
            if (mTimer != null) {
                mTimer.Enabled = true;
                mTimer.Start();
            }
        }

        /// <summary>
        /// After a top-left drag the upper panel is stretched to fill all the space above the
        /// header, and that height becomes its expanded height, unless it is collapsed or
        /// animating.
        /// </summary>
        private void StopTimer() {
            if (mTimer != null) {
                mTimer.Stop();
                mTimer.Enabled = false;
            }

            switch (ResizeCorner) {
                case PWEnums.Corners.TopLeft:
                    if (!pnlUp.IsCollapsed() && !pnlUp.ExpandingOrCollapsing()) {
                        pnlUp.Height = pnlHeader.Top - 0;
                        pnlUp.SetExpandHeight(pnlUp.Height, UpperDeltaHeight);
                    }
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// Restack, set the height, drop the crop, restack again, compute the width, then crop once
        /// more, so the final region is built from the final size and positions.
        /// </summary>
        private void FullResize() {
            UpdateTops();
            ResizeThis();
            UncropThis();
            UpdateTops();
            FixHeaderOffset();
            CropThisAndSetMargins();
        }

        private void ExpandOrCollapseAll() {
            if (!pnlDown.IsCollapsed()) CollapseAll();
            else ExpandAll();
        }

        private void ExpandAll() {
            pnlUp.Expand();
            pnlDown.Expand();
        }

        private void CollapseAll() {
            pnlUp.Collapse();
            pnlDown.Collapse();
        }

        /// <summary>
        /// Panels with no width or height add nothing; bounds are taken in this control's client
        /// coordinates.
        /// </summary>
        private void AddRoundedPanel(Graphics graphics, GraphicsPath graphicsPath, Control panel, int radius, PWEnums.Corners corners) {
            if (panel.Size.Height <= 0 || panel.Size.Width <= 0) return;
            RectangleF rect = new Rectangle(new Point(panel.Left, panel.Top), panel.Size);
            graphicsPath.AddPath(graphics.GenerateRoundedRectangle(rect, radius, corners), true);
        }

        /// <summary>
        /// The grab square is part of the shape only when resizing is on and the panel it hangs
        /// from is not collapsed.
        /// </summary>
        private void AddGrabRegion(GraphicsPath graphicsPath) {
            if (!Resizable) return;
            Rectangle region;
            switch (ResizeCorner) {
                case PWEnums.Corners.TopLeft:
                    if (pnlUp.IsCollapsed()) return;
                    break;
                default:
                    if (pnlDown.IsCollapsed()) return;
                    break;
            }
            region = GetGrabRegion();
            graphicsPath.AddRectangle(region);
        }

        /// <summary>
        /// Bottom-right: a square just below the lower panel, flush with its right edge; a 700-wide
        /// panel at Left 100 whose bottom is 177 gives (784, 177, 16, 16). Top-left: a square just
        /// left of the upper panel's top edge.
        /// </summary>
        private Rectangle GetGrabRegion() {
            Rectangle region;
            switch (ResizeCorner) {
                case PWEnums.Corners.TopLeft:
                    region = new Rectangle(new Point(pnlUp.Left - mGrabSize, pnlUp.Bounds.Top), new Size(mGrabSize, mGrabSize));
                    break;
                default:
                    region = new Rectangle(new Point(pnlDown.Bounds.Right - mGrabSize, pnlDown.Bounds.Bottom), new Size(mGrabSize, mGrabSize));
                    break;
            }
            return region;
        }

        /// <summary>
        /// Stacks the parts with no gaps from y = 0; with the designer sizes the upper panel spans
        /// 0–64, the header 64–113 and the lower panel 113–177.
        /// </summary>
        private void UpdateTops() {
            pnlUp.Top = 0;
            pnlHeader.Top = pnlUp.Bottom;
            pnlDown.Top = pnlHeader.Bottom;
        }

        /// <summary>
        /// Sets the region to the full client rectangle and repaints, so nothing is clipped while
        /// the size changes.
        /// </summary>
        private void UncropThis() {
            Rectangle rectangle = new Rectangle(new Point(0, 0), Size);
            Region r = new Region(rectangle);
            Region = r;
            Invalidate();
        }

        private void CropThisAndSetMargins() {
            CropThis();
            SetMoveBoundsToHeader();
        }

        /// <summary>
        /// A collapsed upper panel shifts the rectangle up by its expanded height (height kept); a
        /// collapsed lower panel extends it downward by its expanded height. A rectangle that ends
        /// at or above zero, or has no height, is passed on with zero height.
        /// </summary>
        private void SetMoveBoundsToHeader() {
            Rectangle moveBounds = mMoveBounds;
            if (pnlUp.IsCollapsed()) moveBounds.Y -= pnlUp.GetExpandHeight();
            if (pnlDown.IsCollapsed()) moveBounds.Height += pnlDown.GetExpandHeight();
            if (moveBounds.Bottom <= 0 || moveBounds.Bottom <= moveBounds.Top) moveBounds.Height = 0;
            pnlHeader.SetMoveBounds(moveBounds);
        }

        /// <summary>
        /// The radius is the upper panel's rounding less CUTBORDER, floored at 0. The upper panel
        /// is rounded on top, the lower on the bottom and the header only where it sticks out;
        /// everything outside the path is filled transparent before the path becomes the control's
        /// Region. The graphics, path and temporary region are disposed, but the new Region stays
        /// with the control.
        /// </summary>
        private void CropThis() {
            if (IsDisposed) return;
            Graphics graphics = CreateGraphics();
            GraphicsPath graphicsPath = new GraphicsPath();
            int radius = pnlUp.GetBorderRounding() - CUTBORDER;
            if (radius < 0) radius = 0;
            PWEnums.Corners cornersUp = PWEnums.Corners.TopLeft | PWEnums.Corners.TopRight;
            PWEnums.Corners cornersHeader = GetHeaderCorners();
            PWEnums.Corners cornersDown = PWEnums.Corners.BottomLeft | PWEnums.Corners.BottomRight;

            AddRoundedPanel(graphics, graphicsPath, pnlUp, radius, cornersUp);
            AddRoundedPanel(graphics, graphicsPath, pnlHeader, radius, cornersHeader);
            AddRoundedPanel(graphics, graphicsPath, pnlDown, radius, cornersDown);
            AddGrabRegion(graphicsPath);

            Region r = new Region(new Rectangle(new Point(0, 0), Size));
            r.Exclude(graphicsPath);
            graphics.FillRegion(Brushes.Transparent, r);

            Region = new Region(graphicsPath);

            graphics.Dispose();
            graphicsPath.Dispose();
            r.Dispose();
        }

        /// <summary>
        /// Also hands the protuberance to the header. A header corner is rounded only where the
        /// header reaches past that panel edge: header Left 0 with upper Left 100 rounds TopLeft,
        /// while equal right edges at 800 leave TopRight square.
        /// </summary>
        private PWEnums.Corners GetHeaderCorners() {
            pnlHeader.SetProjection(mHeaderProtuberance);
            PWEnums.Corners corners = PWEnums.Corners.None;
            if (pnlUp.Left > pnlHeader.Left) corners |= PWEnums.Corners.TopLeft;
            if (pnlUp.Left + pnlUp.Width < pnlHeader.Left + pnlHeader.Width) corners |= PWEnums.Corners.TopRight;
            if (pnlDown.Left > pnlHeader.Left) corners |= PWEnums.Corners.BottomLeft;
            if (pnlDown.Left + pnlDown.Width < pnlHeader.Left + pnlHeader.Width) corners |= PWEnums.Corners.BottomRight;
            return corners;
        }

        /// <summary>
        /// The height leaves one grab square below the lower panel: 177 + 16 = 193, the designer
        /// height. Setting Height raises Resize, and the guard makes that nested call only realign.
        /// </summary>
        private void ResizeThis() {
            if (mResizing) {
                AlignPanels();
            } else {
                mResizing = true;
                AlignPanels();
                Height = pnlDown.Bottom + mGrabSize;
                mResizing = false;
            }
        }

        /// <summary>
        /// Each panel's current height is recorded as its expanded height; only the lower panel is
        /// moved vertically, directly under the header.
        /// </summary>
        private void AlignPanels() {
            pnlUp.SetExpandHeight(pnlUp.Height, UpperDeltaHeight);
            pnlDown.Top = pnlHeader.Bottom;
            pnlDown.SetExpandHeight(pnlDown.Height, LowerDeltaHeight);
            AlignPanelsToRight();
        }

        /// <summary>
        /// Right edges meet the control's right edge, so a 700-wide panel in an 800-wide control
        /// sits at Left 100.
        /// </summary>
        private void AlignPanelsToRight() {
            pnlUp.Left = this.Width - pnlUp.Width;
            pnlDown.Left = this.Width - pnlDown.Width;
        }

        /// <summary>
        /// The sender is ignored; the icon follows the state of the panel at the given position.
        /// </summary>
        private void SetCollapsedIcon(object sender, PWEnums.VerticalPosition position) {
            PWPanel pnl = GetPanel(position);
            pnlHeader.SetCollapsedIcon(position, pnl.IsCollapsed());
            pnl = null;
        }

        /// <summary>
        /// Returns null for any position other than Up or Down.
        /// </summary>
        private PWPanel GetPanel(PWEnums.VerticalPosition position) {
            PWPanel pnl = null;
            switch (position) {
                case PWEnums.VerticalPosition.Up:
                    pnl = pnlUp;
                    break;
                case PWEnums.VerticalPosition.Down:
                    pnl = pnlDown;
                    break;
                default:
                    break;
            }
            return pnl;
        }

        /// <summary>
        /// The panels are anchored top-left while Width changes so the control's width change does
        /// not stretch them, and both then get the upper panel's earlier anchor. Width is the wider
        /// panel plus the protuberance, 700 + 100 = 800; without an inglobed control a panel with
        /// no buttons is ignored, so the upper width is used when the lower MaxButtons is 0.
        /// </summary>
        private void FixHeaderOffset() {
            AnchorStyles pnlUpAnchor = pnlUp.Anchor;
            pnlUp.Anchor = AnchorStyles.Top | AnchorStyles.Left;
            pnlDown.Anchor = pnlUp.Anchor;
            int maxWidth;
            if (mHeaderProtuberance == 0) {
                int minWidth = pnlHeader.GetMinWidth();
                if (mMinWidth < minWidth) mMinWidth = minWidth;
                if (pnlUp.Width < mMinWidth) pnlUp.Width = mMinWidth;
                if (pnlDown.Width < mMinWidth) pnlDown.Width = mMinWidth;
            }
            maxWidth = Math.Max(pnlUp.Width, pnlDown.Width);
            if (mInglobedControl == null) {
                if (pnlDown.MaxButtons == 0) maxWidth = pnlUp.Width;
                else if (pnlUp.MaxButtons == 0) maxWidth = pnlDown.Width;
            }
            Width = maxWidth + mHeaderProtuberance;
            pnlUp.Anchor = pnlUpAnchor;
            pnlDown.Anchor = pnlUpAnchor;
        }
    }
}

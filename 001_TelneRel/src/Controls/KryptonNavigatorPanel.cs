/*
 * Draws a panel with a row of equal-width toggle tabs across its top and a painted body below
 * them, and reports which tab is checked through OnTabChanged. Assigning Tabs rebuilds the buttons
 * from PageTab entries. OnResize recomputes the paint rectangles and tab bounds. Checking a tab
 * widens it by the leftover pixels and raises the event with the tab's position in the Tabs array.
 * Colours and the font come from the global Krypton palette: they are read again when the handle
 * is created and whenever either palette changes. Dispose detaches the palette handler and
 * disposes the tab buttons.
 */
using System;
using System.ComponentModel;
using ComponentFactory.Krypton.Navigator;
using ComponentFactory.Krypton.Toolkit;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;

namespace TelneRel.Controls
{
    /// <summary>
    /// A KryptonPanel whose body is painted entirely in OnPaint and whose tab strip is a set of
    /// KryptonGlowTab children kept in one KryptonCheckSet.
    /// </summary>
    public class KryptonNavigatorPanel : KryptonPanel
    {
        /// <summary>
        /// The index passed to handlers is the tab's position in Tabs, taken from the button's Tag,
        /// not its position among the check buttons.
        /// </summary>
        public delegate void OnTabChangedHandler(KryptonNavigatorPanel sender, int index);
        public event OnTabChangedHandler OnTabChanged;
        public bool IsTextAlternative { get; set; }
        public bool IsBorderAlternative { get; set; }
        public ContentAlignment TextAlign { get { return this._textAlign; } set { this._textAlign = value; } }
        public LinearGradientMode GradientMode { get { return this._gradientMode; } set { this._gradientMode = value; } }
        public string TextValue { get; set; }
        public int BorderWidth { get; set; }
        /// <summary>
        /// This property and Statuscolor repaint only when the value actually changes, while
        /// TextValue, BorderWidth and the alternative flags need a separate Invalidate to show.
        /// </summary>
        public bool IsStatuscolorVisible { get { return this._isStatuscolorVisible; } set { if (this._isStatuscolorVisible == value) return; this._isStatuscolorVisible = value; this.Invalidate(); } }
        public Color Statuscolor { get { return this._statuscolor; } set { if (this._statuscolor == value) return; this._statuscolor = value; this.Invalidate(); } }
        /// <summary>
        /// The setter compares references, so changing entries inside the current array and
        /// assigning it again does not rebuild the buttons.
        /// </summary>
        [Browsable(false)]
        public PageTab[] Tabs { get { return this._tabs; } set { if (this._tabs == value) return; this._tabs = value; this.ReInitTabs(); this.Invalidate(); } }
        /// <summary>
        /// Returns -1 once DeInit has cleared kTabs, and setting it then has no effect.
        /// </summary>
        [Browsable(false)]
        public int SelectedIndex { get { if (this.kTabs == null) return -1; return this.kTabs.CheckedIndex; } set { if (this.kTabs == null) return; this.kTabs.CheckedIndex = value; } }
        /// <summary>
        /// Height of the tab strip in pixels; the text area starts below it, so changing it only
        /// affects layout after the next resize.
        /// </summary>
        public int TabHeight { get; set; }

        /// <summary>
        /// Holds every tab button; with AllowUncheck off, once a button is checked one stays
        /// checked until the set is cleared.
        /// </summary>
        private KryptonCheckSet kTabs;
        /// <summary>
        /// Outer outline rectangle used for the border, status band and row placement; it is one
        /// pixel smaller than the client size so a pen drawn on it stays visible.
        /// </summary>
        private Rectangle rectArea = new Rectangle();
        private Rectangle rectText = new Rectangle();
        /// <summary>
        /// Area inside a one-pixel margin that receives the background gradient.
        /// </summary>
        private Rectangle rectInternal = new Rectangle();
        private ContentAlignment _textAlign = ContentAlignment.TopCenter;
        private LinearGradientMode _gradientMode = LinearGradientMode.Vertical;
        private bool _isStatuscolorVisible = false;
        private Color _statuscolor = Color.Empty;
        private PageTab[] _tabs = new PageTab[0];

        public KryptonNavigatorPanel()
            : base()
        {
            // AllPaintingInWmPaint with DoubleBuffer makes the whole custom paint happen off
            // screen in one pass, and ResizeRedraw repaints the entire control after a size
            // change.
            SetStyle(System.Windows.Forms.ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(System.Windows.Forms.ControlStyles.DoubleBuffer, true);
            SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, true);
            // WinForms rejects a transparent BackColor unless this style is set first, so it must
            // come before the assignment below.
            SetStyle(System.Windows.Forms.ControlStyles.SupportsTransparentBackColor, true);
            UpdateStyles();
            this.BackColor = Color.Transparent;
            this.TabHeight = 26;

            this.kTabs = new KryptonCheckSet();
            this.kTabs.AllowUncheck = false;
            this.kTabs.CheckedButtonChanged += Tab_CheckedButtonChanged;

            // The handler is a static event, which keeps a reference to this control until Dispose
            // removes it.
            KryptonManager.GlobalPaletteChanged += KryptonManager_GlobalPaletteChanged;
        }

        ~KryptonNavigatorPanel()
        {
            KryptonManager.GlobalPaletteChanged -= KryptonManager_GlobalPaletteChanged;
        }

        /// <summary>
        /// A palette switched application-wide changes the colours and font taken in InitColors, so
        /// they are read again and the panel repaints.
        /// </summary>
        private void KryptonManager_GlobalPaletteChanged(object sender, EventArgs e)
        {
            this.InitColors();
        }

        /// <summary>
        /// Colours copied from the palette in InitColors; until that runs they hold the default
        /// Color value.
        /// </summary>
        Color cClient;
        Color cNormal;
        Color cAlternative;
        Color cNotAlternative;
        Color cDrawText;
        /// <summary>
        /// Leaves the previous colours in place when no global palette is set; otherwise it also
        /// replaces the control font, which the text drawing in OnPaint relies on.
        /// </summary>
        private void InitColors()
        {
            var s = KryptonManager.CurrentGlobalPalette;
            if (s == null) return;
            this.cClient = s.GetBackColor1((PaletteBackStyle)58, PaletteState.Normal);
            this.cNormal = s.GetBackColor1((PaletteBackStyle)57, PaletteState.Normal);
            this.cAlternative = s.ColorTable.ButtonCheckedGradientBegin;
            this.cNotAlternative = s.ColorTable.OverflowButtonGradientEnd;
            this.cDrawText = s.GetContentShortTextColor1((PaletteContentStyle)45, PaletteState.Normal);
            this.Font = s.GetContentShortTextFont((PaletteContentStyle)45, PaletteState.Normal);
            s = null;
            this.Invalidate();
        }

        /// <summary>
        /// Called once the handle exists so that a freshly built set with buttons shows a checked
        /// tab; an existing selection is left alone.
        /// </summary>
        private void SelectTab()
        {
            if (this.kTabs == null) return;
            if (this.kTabs.CheckButtons.Count > 0 && this.kTabs.CheckedButton == null) this.kTabs.CheckedIndex = 0;
        }

        private void ReInitTabs()
        {
            // The checked index is read before the buttons are removed, because removing them
            // loses it. It is restored only when the new set has buttons; -1 is assigned when
            // nothing was checked, and the first button when the new set is too short.
            int checkedIndex = this.kTabs != null && this.kTabs.CheckedIndex >= 0 ? this.kTabs.CheckedIndex : -1;
            this.DeInitTabs();
            this.InitTabs();
            if (this.kTabs != null && this.kTabs.CheckButtons.Count > 0) this.kTabs.CheckedIndex = checkedIndex < this.kTabs.CheckButtons.Count ? checkedIndex : 0;
        }
        
        /// <summary>
        /// Entries that are null get no button, but the loop index still advances, so a button's
        /// Tag and position keep pointing at its slot in Tabs.
        /// </summary>
        private void InitTabs()
        {
            if (this.kTabs == null) return;
            if (this._tabs == null) return;
            if (this._tabs.Length == 0) return;
            // Integer division drops the remainder, so with Width 301 and three tabs each button
            // is 100 wide; ResizeTabs later gives the spare pixel to the checked tab.
            int TabWidth = this.Width / this._tabs.Length;
            for (int i = 0; i < this._tabs.Length; i++)
            {
                var t = this._tabs[i];
                if (t == null) continue;
                var tab = new KryptonGlowTab();
                tab.AllowDrop = true;
                tab.Text = t.Text;
                tab.Enabled = t.Enabled;
                tab.DragEnter += Tab_DragEnter;
                // Stored so Tab_CheckedButtonChanged can turn the checked button back into an
                // index for OnTabChanged.
                tab.Tag = i;
                t = null;

                this.kTabs.CheckButtons.Add(tab);
                this.Controls.Add(tab);
                tab.Location = new Point(TabWidth * i, 0);
                tab.Size = new Size(TabWidth, this.TabHeight);
                tab = null;
            }
        }

        /// <summary>
        /// Lays the buttons out left to right at one height; the checked button absorbs the pixels
        /// that integer division leaves over, so the row spans the full width.
        /// </summary>
        private void ResizeTabs()
        {
            if (this.kTabs == null) return;
            if (this.kTabs.CheckButtons != null && this.kTabs.CheckButtons.Count > 0)
            {
                var TabWidth = this.Width / this._tabs.Length;
                // Example: Width 301 and three tabs give TabWidth 100 and difference 1; with the
                // middle tab checked the buttons sit at x 0, 100 and 201 with widths 100, 101 and
                // 100.
                var difference = this.Width - (this._tabs.Length * TabWidth);
                int diff = 0;
                int x = 0;
                for (int i = 0; i < this.kTabs.CheckButtons.Count; i++)
                {
                    var tab = this.kTabs.CheckButtons[i] as KryptonGlowTab;
                    if (tab == null) continue;
                    var width = tab.Checked ? TabWidth + difference : TabWidth;
                    tab.Location = new Point(x, 0);
                    diff = tab.Checked ? difference : 0;
                    // Every later button is shifted by the extra width the checked one received,
                    // so they do not overlap.
                    x = x + TabWidth + diff;
                    tab.Size = new Size(width, this.TabHeight);

                    tab = null;
                }
            }
        }

        /// <summary>
        /// Unhooks and disposes each glow tab before removing it from the set.
        /// </summary>
        private void DeInitTabs()
        {
            if (this.kTabs == null) return;
            if (this.kTabs.CheckButtons == null) return;
            while (this.kTabs.CheckButtons.Count > 0)
            {
                var tab = this.kTabs.CheckButtons[0] as KryptonGlowTab;
                // A button of another type stops the loop, and the final Clear then removes
                // whatever is left without disposing it.
                if (tab == null) break;
                tab.DragEnter -= Tab_DragEnter;
                this.kTabs.CheckButtons.RemoveAt(0);
                tab.Dispose();
                tab = null;
            }
            this.kTabs.CheckButtons.Clear();
        }
        
        /// <summary>
        /// After this runs kTabs is null, and every method that touches tabs returns early.
        /// </summary>
        private void DeInit()
        {
            this.DeInitTabs();
            if (this.kTabs != null)
                this.kTabs.CheckedButtonChanged -= Tab_CheckedButtonChanged;
            this.kTabs = null;
        }

        protected override void OnPaletteChanged(EventArgs e)
        {
            base.OnPaletteChanged(e);
            this.InitColors();
        }

        /// <summary>
        /// Colours and selection are set here because the palette and the child buttons are ready
        /// once the handle exists.
        /// </summary>
        protected override void CreateHandle()
        {
            base.CreateHandle();
            this.InitColors();
            this.SelectTab();
        }

        protected override void Dispose(bool disposing)
        {
            // Detaching here ends the static palette event's reference to this control.
            KryptonManager.GlobalPaletteChanged -= KryptonManager_GlobalPaletteChanged;
            this.DeInit();
            base.Dispose(disposing);
        }
        
        /// <summary>
        /// The rectangles are cached for OnPaint; rectText begins under the tab strip, so its
        /// height goes negative when the control is shorter than TabHeight.
        /// </summary>
        protected override void OnResize(EventArgs eventargs)
        {
            base.OnResize(eventargs);
            rectArea = new Rectangle(0, 0, Width - 1, Height - 1);
            rectText = new Rectangle(0, TabHeight, Width - 1, Height - TabHeight - 1);
            rectInternal = new Rectangle(1, 1, Width - 2, Height - 2);
            this.ResizeTabs();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (e == null || e.Graphics == null) return;
            var g = e.Graphics;
            var state = g.Save();
            try
            {
                // Smooth text and anti-aliasing are turned on only when a palette is set and it is
                // not using system colours.
                if (KryptonManager.CurrentGlobalPalette != null && !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
                {
                    g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;
                    g.SmoothingMode = SmoothingMode.AntiAlias;
                }

                // Horizontal and vertical modes get a linear gradient between the two palette
                // colours; the diagonal modes fall through to a path gradient.
                if (this._gradientMode == LinearGradientMode.Horizontal | this._gradientMode == LinearGradientMode.Vertical)
                {
                    using(var brush = new LinearGradientBrush(rectInternal, cClient, cNormal, _gradientMode))
                    {
                        g.FillRectangle(brush, rectInternal);
                    }
                }
                else
                {
                    using(var path = new GraphicsPath())
                    {
                        path.AddRectangle(rectInternal);
                        using(var brush = new PathGradientBrush(path))
                        {
                            brush.SurroundColors = new Color[] { ControlPaint.Dark(cClient) };
                            brush.CenterColor = cNormal;
                            // ForwardDiagonal puts the bright centre colour at the top-left corner
                            // of the inner rectangle, and BackwardDiagonal puts it at its
                            // bottom-right.
                            if (_gradientMode == LinearGradientMode.ForwardDiagonal)
                                brush.CenterPoint = new Point(rectInternal.X, rectInternal.Y);
                            else
                                brush.CenterPoint = new Point(rectInternal.Width, rectInternal.Height);
                            g.FillRectangle(brush, rectInternal);
                        }
                    }
                }

                // The status band is an 18-pixel strip in a darker shade of Statuscolor, placed in
                // the same row as the text alignment.
                if (this._isStatuscolorVisible == true && this._statuscolor != Color.Empty)
                {
                    var statusRect = Rectangle.Empty;
                    // ContentAlignment values are single bits: 1, 2 and 4 are the top row, 16, 32
                    // and 64 the middle and 256, 512 and 1024 the bottom; MiddleCenter (32)
                    // therefore centres the band at half the height minus 9.
                    if (((int)this._textAlign & (int)Math.Pow(2, 0)) > 0 |
                        ((int)this._textAlign & (int)Math.Pow(2, 1)) > 0 |
                        ((int)this._textAlign & (int)Math.Pow(2, 2)) > 0)
                        statusRect = new Rectangle(0, 0, this.rectArea.Width, 18);
                    else if (((int)this._textAlign & (int)Math.Pow(2, 4)) > 0 |
                             ((int)this._textAlign & (int)Math.Pow(2, 5)) > 0 |
                             ((int)this._textAlign & (int)Math.Pow(2, 6)) > 0)
                        statusRect = new Rectangle(0, (this.rectArea.Height / 2) - 9, this.rectArea.Width, 18);
                    else if (((int)this._textAlign & (int)Math.Pow(2, 8)) > 0 |
                             ((int)this._textAlign & (int)Math.Pow(2, 9)) > 0 |
                             ((int)this._textAlign & (int)Math.Pow(2, 10)) > 0)
                        statusRect = new Rectangle(0, this.rectArea.Height - 18, this.rectArea.Width, 18);

                    using(var brush = new SolidBrush(ControlPaint.Dark(this._statuscolor)))
                    {
                        g.FillRectangle(brush, statusRect);
                    }
                }

                // The border uses the alternative palette colour when IsBorderAlternative is set,
                // and the overflow button colour otherwise.
                if (this.BorderWidth > 0)
                {
                    var brdrColor = this.cNotAlternative;
                    if (this.IsBorderAlternative == true) brdrColor = cAlternative;
                    using (var Pen = new Pen(brdrColor, this.BorderWidth))
                    {
                        g.DrawRectangle(Pen, this.rectArea);
                    }
                    
                }

                if (!string.IsNullOrEmpty(this.TextValue))
                {
                    var drawColor = this.cDrawText;
                    if (this.IsTextAlternative == true) drawColor = this.cAlternative;

                    if (this.Font != null)
                    {
                        using (var sf = new StringFormat())
                        {
                            // The same alignment bits pick the horizontal position: bits 0, 4 and
                            // 8 are the left column, 1, 5 and 9 the centre and 2, 6 and 10 the
                            // right, so TopCenter (2) gives Center.
                            if (((int)this._textAlign & (int)Math.Pow(2, 0)) > 0 |
                                ((int)this._textAlign & (int)Math.Pow(2, 4)) > 0 |
                                ((int)this._textAlign & (int)Math.Pow(2, 8)) > 0)
                                sf.Alignment = System.Drawing.StringAlignment.Near;
                            else if (((int)this._textAlign & (int)Math.Pow(2, 1)) > 0 |
                                     ((int)this._textAlign & (int)Math.Pow(2, 5)) > 0 |
                                     ((int)this._textAlign & (int)Math.Pow(2, 9)) > 0)
                                sf.Alignment = System.Drawing.StringAlignment.Center;
                            else if (((int)this._textAlign & (int)Math.Pow(2, 2)) > 0 |
                                     ((int)this._textAlign & (int)Math.Pow(2, 6)) > 0 |
                                     ((int)this._textAlign & (int)Math.Pow(2, 10)) > 0)
                                sf.Alignment = System.Drawing.StringAlignment.Far;

                            // The vertical position is chosen by row in the same way, so TopCenter
                            // gives Near and the text sits at the top of the area below the tabs.
                            if (((int)this._textAlign & (int)Math.Pow(2, 0)) > 0 |
                                ((int)this._textAlign & (int)Math.Pow(2, 1)) > 0 |
                                ((int)this._textAlign & (int)Math.Pow(2, 2)) > 0)
                                sf.LineAlignment = System.Drawing.StringAlignment.Near;
                            if (((int)this._textAlign & (int)Math.Pow(2, 4)) > 0 |
                                ((int)this._textAlign & (int)Math.Pow(2, 5)) > 0 |
                                ((int)this._textAlign & (int)Math.Pow(2, 6)) > 0)
                                sf.LineAlignment = System.Drawing.StringAlignment.Center;
                            if (((int)this._textAlign & (int)Math.Pow(2, 8)) > 0 |
                                ((int)this._textAlign & (int)Math.Pow(2, 9)) > 0 |
                                ((int)this._textAlign & (int)Math.Pow(2, 10)) > 0)
                                sf.LineAlignment = System.Drawing.StringAlignment.Far;

                            // Text is drawn with a new font built from the current font's
                            // properties, and that font is disposed right after drawing.
                            using (var f = new Font(this.Font.FontFamily,
                                this.Font.Size,
                                this.Font.Style, this.Font.Unit, this.Font.GdiCharSet, this.Font.GdiVerticalFont))
                            {
                                using (var solidBrush = new SolidBrush(drawColor))
                                {
                                    g.DrawString(this.TextValue, f, solidBrush, this.rectText, sf);
                                }
                            }
                        }
                    }
                    
                }
            }
            catch { base.OnPaint(e); }
            finally { if (g != null && state != null) g.Restore(state); }
            g = null;
            state = null;
        }

        /// <summary>
        /// ResizeTabs runs first so the newly checked tab takes the spare width before handlers see
        /// the change.
        /// </summary>
        private void Tab_CheckedButtonChanged(object sender, EventArgs e)
        {
            var tab = this.kTabs.CheckedButton as KryptonGlowTab;
            if (tab == null || tab.Tag == null) return;
            this.ResizeTabs();
            int index = 0;
            // Tag holds the boxed index set in InitTabs; parsing its text recovers it, and a value
            // that does not parse suppresses the event.
            if (!int.TryParse(tab.Tag.ToString(), out index)) return;
            tab = null;
            if(this.OnTabChanged!=null) this.OnTabChanged(this, index);
        }

        /// <summary>
        /// Dragging something over a tab checks that tab, so the panel switches pages during a
        /// drag; the Scroll effect is reported for the drag.
        /// </summary>
        private void Tab_DragEnter(object sender, DragEventArgs e)
        {
            var tab = sender as KryptonGlowTab;
            if (tab == null) return;
            e.Effect = DragDropEffects.Scroll;
            this.kTabs.CheckedButton = tab;
            tab = null;
        }

        /// <summary>
        /// Enables each tab whose Range falls within the given bounds and mirrors the result onto
        /// the button at the same position.
        /// </summary>
        public void SetTabRange(int min, int max)
        {
            if (this._tabs == null) return;
            if (this.kTabs == null) return;
            for (int i = 0; i < this._tabs.Length; i++)
            {
                var t = this._tabs[i];
                if (t == null) continue;
                // Example: Range (5, 10) with min 3 and max 7 is enabled because 3 <= 5 and 7 >=
                // 5; with min 6 it is disabled because the start 5 lies below min.
                t.Enabled = (min <= t.Range.X && (max >= t.Range.Y || max >= t.Range.X));
                var tab = i >= 0 && i < this.kTabs.CheckButtons.Count ? this.kTabs.CheckButtons[i] as KryptonGlowTab : null;
                if (tab != null) tab.Enabled = t.Enabled;
                tab = null;
                t = null;
            }
            this.Invalidate();
        }
    }

    /// <summary>
    /// Describes one tab: its caption, whether it can be clicked, and a Range whose X and Y are
    /// compared against the bounds in SetTabRange.
    /// </summary>
    public class PageTab
    {
        public string Text { get; set; }
        public bool Enabled { get; set; }
        public Point Range { get; set; }

        public PageTab(string text, Point pt, bool enabled)
        {
            this.Text = text;
            this.Range = pt;
            this.Enabled = enabled;
        }
    }
}

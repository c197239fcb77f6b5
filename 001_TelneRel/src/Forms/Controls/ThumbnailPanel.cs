/*
 * Wraps a FlowTable of thumbnail controls in a two-by-two TableLayoutPanel: the flow table fills
 * the large cell, a vertical slider sits to its right and a horizontal slider sits below it. Items
 * are added, removed and looked up through the panel, which forwards each call to the flow table,
 * and the flow table's click, double-click and hover events are raised again as the panel's own
 * events. The flow table reports through its ScrollVisible event whether a slider is needed and
 * how many positions it spans. CheckScrollVisible turns that report into the Scrolls flags, and
 * ChangeScrolls turns the flags into slider visibility and the size of the second row and column.
 * Slider Scroll events shift the flow table's CurrentRows or CurrentColumns by the change in
 * value, while Refresh and Scroll move themselves onto the control's thread when they are called
 * from another one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Windows.Forms;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;
using System.ComponentModel;

namespace TelneRel.Forms.Controls {
    public partial class ThumbnailPanel : KryptonPanel {
        /// <summary>
        /// The designer setup must run first, because most members below read the child controls it
        /// creates and fall back to a default while those are still null.
        /// </summary>
        public ThumbnailPanel() {
            InitializeComponent();

            InitializeLanguage();
        }

        private void InitializeLanguage() {

        }

        #region Event
        /// <summary>
        /// 滑鼠按下兩次事件
        /// </summary>
        [Description("Event fires when the double click mouse get control object."), Category("Behavior")]
        public event OnMouseDoubleClickEventHandler MouseDoubleClick;
        /// <summary>
        /// 滑鼠按下一次事件
        /// </summary>
        [Description("Event fires when the click mouse get control object."), Category("Behavior")]
        public event OnMouseClickEventHandler MouseClick;
        /// <summary>
        /// 滑鼠移動上事件
        /// </summary>
        [Description("Event fires when the over mouse get control object."), Category("Behavior")]
        public event OnMouseHoverEventHandler MouseHover;
        #endregion   

        #region Flow
        /// <summary>
        /// 滑鼠按下一次事件的物件方法
        /// </summary>
        /// <param name="sender">事件物件</param>
        /// <param name="e">滑鼠事件</param>
        public delegate void OnMouseClickEventHandler(object sender, MouseEventArgs e);
        /// <summary>
        /// 滑鼠按下兩次事件的物件方法
        /// </summary>
        /// <param name="sender">事件物件</param>
        /// <param name="e">滑鼠事件</param>
        public delegate void OnMouseDoubleClickEventHandler(object sender, MouseEventArgs e);
        /// <summary>
        /// 滑鼠停留事件的物件方法
        /// </summary>
        /// <param name="sender">事件物件</param>
        /// <param name="e">滑鼠事件</param>
        public delegate void OnMouseHoverEventHandler(object sender, EventArgs e);
            /// <summary>
        /// 滑鼠按下兩次事件
        /// </summary>
        /// <param name="sender">事件物件</param>
        /// <param name="e">滑鼠事件</param>
        private void flowThumbnail_MouseDoubleClick(object sender, MouseEventArgs e) {
            // The sender the flow table supplied is passed on unchanged, so handlers receive that
            // sender and not this panel; with no handler attached nothing happens.
            if (this.MouseDoubleClick != null)
                this.MouseDoubleClick(sender, e);
        }
      
        /// <summary>
        /// 滑鼠按下一次事件
        /// </summary>
        /// <param name="sender">事件物件</param>
        /// <param name="e">滑鼠事件</param>
        private void flowThumbnail_MouseClick(object sender, MouseEventArgs e) {
            // This is the same relay as for double-click: the flow table's click reaches
            // subscribers of this panel's MouseClick with the original sender and arguments.
            if (this.MouseClick != null)
                this.MouseClick(sender, e);
        }
        
        /// <summary>
        /// 滑鼠停留事件
        /// </summary>
        /// <param name="sender">事件物件</param>
        /// <param name="e">滑鼠事件</param>
        private void flowThumbnail_MouseHover(object sender, EventArgs e) {
            // The hover relay carries a plain EventArgs, so no cursor position is forwarded.
            if (this.MouseHover != null)
                this.MouseHover(sender, e);
        }
        #endregion

        #region Delegate 
        /// <summary>
        /// the delegate method for Refresh, because call by different thread
        /// </summary>
        private delegate void RefreshCallback();
        #endregion

        #region Property
        /// <summary>
        /// These are the current scrollbar flags. Both matches the designer layout, where the
        /// second row and column already have the default bar width of 10, so nothing has to call
        /// ChangeScrolls at start-up.
        /// </summary>
        private ScrollBars _scrolls = ScrollBars.Both;
        /// <summary>
        /// 設定或是取得 Scroll
        /// </summary>
        [Description("Gets or sets the scrollbars"), Category("ThumbnailPanel"), DefaultValue(typeof(ScrollBars), "Both")]
        public ScrollBars Scrolls {
            get { return _scrolls; }
            set {
                // Returning on an unchanged value means ChangeScrolls, and the flow table call it
                // makes, run only when the flags really change; CheckScrollVisible relies on this
                // when it sets a flag that may already be present.
                if (_scrolls == value) return;

                this._scrolls = value;

                ChangeScrolls();
            }
        }

        /// <summary>
        /// This holds the width in pixels of the slider row and column. It is read and written
        /// through ScrollSize, and ChangeScrolls applies it to the table layout.
        /// </summary>
        private int _scrollLength = 10;
        /// <summary>
        /// 設定或是取得 Scroll 棒的長度
        /// </summary>
        [Description("Gets or sets the scrollbars thumb length."), Category("ThumbnailPanel"), DefaultValue(15)]
        public int ScrollLength {
            // This reads the thumb size of the vertical slider, and the setter writes the same
            // value to both sliders; the width of the bar row and column is not affected.
            get {
                if (this.vSlider == null)
                    return 15;
                else
                    return vSlider.ThumbSize;
            }
            set {
                if (this.vSlider != null)
                    vSlider.ThumbSize = value;

                if (this.hSlider != null)
                    hSlider.ThumbSize = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Scroll 的寬度
        /// </summary>
        [Description("Gets or sets the scrollbars thumb size."), Category("ThumbnailPanel"), DefaultValue(10)]
        public int ScrollSize {
            get { return this._scrollLength; }
            set {
                // Zero or negative widths are ignored, so a bar row or column is collapsed only
                // through the Scrolls flags and never through this value.
                if (value <= 0)
                    return;

                this._scrollLength = value;
                // The layout is re-applied at once, e.g. ScrollSize = 14 with Scrolls = Vertical
                // makes the right-hand column 14 wide and keeps the bottom row at 0.
                ChangeScrolls();
            }
        }
        /// <summary>
        /// 設定或是取得 Scroll 滑鼠每次滾動的距離
        /// </summary>
        [Description("Gets or sets the scrollbars mouse wheel division value."), Category("ThumbnailPanel"), DefaultValue(10)]
        public int ScrollMouseWheelValue {
            // The vertical slider's MouseWheelBarPartitions is reported for both sliders; the
            // setter keeps the two in step.
            get {
                if (this.vSlider == null)
                    return 10;
                else
                    return vSlider.MouseWheelBarPartitions;
            }
            set {
                if (this.vSlider != null)
                    vSlider.MouseWheelBarPartitions = value;

                if (this.hSlider != null)
                    hSlider.MouseWheelBarPartitions = value;
            }
        }
        /// <summary>
        /// 設定scroll的圓角度
        /// </summary>
        [Description("Set Sliders's border round rect size"),
        Category("ThumbnailPanel"),
        DefaultValue(typeof(Size), "8; 8")]
        public Size ScrollRounded {
            // Only the vertical slider's border size is read. The setter applies one size to the
            // border and the thumb of both sliders, so the two stay identical when set through
            // here.
            get {
                if (this.vSlider == null)
                    return new Size(8,8);
                else
                    return vSlider.BorderRoundRectSize;
            }
            set {
                if (this.vSlider != null) {
                    vSlider.BorderRoundRectSize = value;
                    vSlider.ThumbRoundRectSize = value;
                }
                if (this.hSlider != null) {
                    hSlider.BorderRoundRectSize = value;
                    hSlider.ThumbRoundRectSize = value;
                }
            }
        }
        /// <summary>
        /// 設定或是取得 Horizontal scroll 的位置
        /// </summary>
        [Description("Set Slider value"),
        Category("ThumbnailPanel"),
        DefaultValue(50)]
        public int HScrollValue {
            // While the slider does not exist yet, each of these slider getters returns the number
            // in its DefaultValue attribute and each setter does nothing.
            get {
                if (hSlider == null)
                    return 50;
                else
                    return hSlider.Value;
            }
            set {
                if (hSlider == null) return;

                // Only the slider value is assigned here; unlike the public Scroll method this
                // makes no ScrollSlider call, and the flow table is shifted only from the Scroll
                // handlers.
                hSlider.Value = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Horizontal scroll 的最小值
        /// </summary>
        [Description("Set HSlider minimal point"),
        Category("ThumbnailPanel"),
        DefaultValue(0)]
        public int HScrollMinimum {
            get {
                if (hSlider == null)
                    return 0;
                else
                    return hSlider.Minimum;
            }
            set {
                if (hSlider == null) return;

                hSlider.Minimum = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Horizontal scroll 的最大值
        /// </summary>
        [Description("Set HSlider maximal point"),
        Category("ThumbnailPanel"),
        DefaultValue(100)]
        public int HScrollMaximum {
            get {
                if (hSlider == null)
                    return 100;
                else
                    return hSlider.Maximum;
            }
            set {
                if (hSlider == null) return;

                // For a top-down or bottom-up flow, CheckScrollVisible overwrites this Maximum
                // whenever the flow table asks for a slider, so a value set here lasts only until
                // the next report.
                hSlider.Maximum = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Horizontal scroll 擺動小變化值
        /// </summary>
        [Description("Set HSlider trackbar's small change"),
        Category("ThumbnailPanel"),
        DefaultValue(1)]
        public uint HScrollSmallChange {
            get {
                if (hSlider == null)
                    return 1;
                else
                    return hSlider.SmallChange;
            }
            set {
                if (hSlider == null) return;

                hSlider.SmallChange = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Horizontal scroll 擺動大變化值
        /// </summary>
        [Description("Set HSlider trackbar's large change"),
        Category("ThumbnailPanel"),
        DefaultValue(5)]
        public uint HScrollLargeChange {
            get {
                if (hSlider == null)
                    return 5;
                else
                    return hSlider.LargeChange;
            }
            set {
                if (hSlider == null) return;

                hSlider.LargeChange = value;
            }
        }

        /// <summary>
        /// 設定或是取得 Vertical scroll 的位置
        /// </summary>
        [Description("Set Slider value"),
        Category("ThumbnailPanel"),
        DefaultValue(50)]
        public int VScrollValue {
            get {
                if (vSlider == null)
                    return 50;
                else
                    return vSlider.Value;
            }
            set {
                if (vSlider == null) return;

                vSlider.Value = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Vertical scroll 的最小值
        /// </summary>
        [Description("Set VSlider minimal point"),
        Category("ThumbnailPanel"),
        DefaultValue(0)]
        public int VScrollMinimum {
            get {
                if (vSlider == null)
                    return 0;
                else
                    return vSlider.Minimum;
            }
            set {
                if (vSlider == null) return;

                vSlider.Minimum = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Vertical scroll 的最大值
        /// </summary>
        [Description("Set VSlider maximal point"),
        Category("ThumbnailPanel"),
        DefaultValue(100)]
        public int VScrollMaximum {
            get {
                if (vSlider == null)
                    return 100;
                else
                    return vSlider.Maximum;
            }
            set {
                if (vSlider == null) return;

                // For a left-to-right or right-to-left flow, CheckScrollVisible overwrites this
                // Maximum each time the flow table asks for the vertical slider.
                vSlider.Maximum = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Vertical scroll 擺動小變化值
        /// </summary>
        [Description("Set VSlider trackbar's small change"),
        Category("ThumbnailPanel"),
        DefaultValue(1)]
        public uint VScrollSmallChange {
            get {
                if (vSlider == null)
                    return 1;
                else
                    return vSlider.SmallChange;
            }
            set {
                if (vSlider == null) return;

                vSlider.SmallChange = value;
            }
        }
        /// <summary>
        /// 設定或是取得 Vertical scroll 擺動大變化值
        /// </summary>
        [Description("Set VSlider trackbar's large change"),
        Category("ThumbnailPanel"),
        DefaultValue(5)]
        public uint VScrollLargeChange {
            get {
                if (vSlider == null)
                    return 5;
                else
                    return vSlider.LargeChange;
            }
            set {
                if (vSlider == null) return;

                vSlider.LargeChange = value;
            }
        }

        /// <summary>
        /// 設定或是取得 當前 rows 位置
        /// </summary>
        [Description("Gets the flow table current cell row."),
        Category("ThumbnailPanel"),
        DefaultValue(0),
        Browsable(false)]
        public int FlowCurrentRow {
            // This gives a read-only view of the flow table's current row offset, which
            // vSlider_Scroll and CheckScrollVisible change.
            get {
                if (this.flowThumbnail == null)
                    return 0;
                else
                    return flowThumbnail.CurrentRows;
            }
        }
        /// <summary>
        /// 設定或是取得 當前 columns 位置
        /// </summary>
        [Description("Gets the flow table current cell column."),
        Category("ThumbnailPanel"),
        DefaultValue(0),
        Browsable(false)]
        public int FlowCurrentColumn {
            // This gives a read-only view of the column offset, which hSlider_Scroll and
            // CheckScrollVisible change.
            get {
                if (this.flowThumbnail == null)
                    return 0;
                else
                    return flowThumbnail.CurrentColumns;
            }
        }
        /// <summary>
        /// 目前使用控制項數量
        /// </summary>
        [Description("Gets the flow table cell count."),
        Category("ThumbnailPanel"),
        DefaultValue(-1),
        Browsable(false)]
        public int Count {
            // Returning -1 rather than 0 marks a missing flow table or collection, so callers can
            // tell "not built" apart from "empty".
            get {
                if (this.flowThumbnail == null)
                    return -1;
                else if (this.flowThumbnail.Controls == null)
                    return -1;
                else
                    return this.flowThumbnail.Controls.Count;
            }
        }
        /// <summary>
        /// 設定或是取得 Cell 的距離
        /// </summary>
        [Description("Gets or sets the flow table spacing cell."),
        Category("ThumbnailPanel"),
        DefaultValue(3)]
        public int FlowSpacing {
            get {
                if (this.flowThumbnail == null)
                    return 3;
                else
                    return flowThumbnail.Spacing;
            }
            set {
                if (this.flowThumbnail == null)
                    return;
                else
                    flowThumbnail.Spacing = value;
            }
        }

        /// <summary>
        /// 設定或是取得 flow 表格流向
        /// </summary>
        [Description("Gets or sets the flow thumbnail direction."),
        Category("ThumbnailPanel"),
        DefaultValue(typeof(FlowDirection), "System.Windows.Forms.FlowDirection.LeftToRight"),
        Browsable(false)]
        public FlowDirection FlowDirection {
            // Changing the direction switches which slider CheckScrollVisible drives:
            // left-to-right and right-to-left flows use the vertical slider and rows, and the
            // other two use the horizontal slider and columns.
            get {
                if (this.flowThumbnail == null)
                    return FlowDirection.LeftToRight;
                else
                    return flowThumbnail.FlowDirection;
            }
            set {
                if (this.flowThumbnail == null)
                    return;
                else
                    flowThumbnail.FlowDirection = value;
            }
        }
       /// <summary>
        /// 設定或是取得 flow 表格的 Row 數量
        /// </summary>
        [Description("Gets or sets the table row number."),
         Category("ThumbnailPanel"),
        DefaultValue(4)]
        public int FlowRows {
            get {
                if (this.flowThumbnail == null)
                    return 4;
                else
                    return flowThumbnail.Rows;
            }
            set {
                // Non-positive counts are dropped without notice, so the flow table never receives
                // a zero or negative row count from here.
                if (value <= 0)
                    return;

                if (this.flowThumbnail == null)
                    return;
                else
                    flowThumbnail.Rows = value;
            }
        }
        /// <summary>
        /// 設定或是取得 flow 表格的 Column 數量
        /// </summary>
        [Description("Gets or sets the table column number."),
         Category("ThumbnailPanel"),
        DefaultValue(3)]
        public int FlowColumns {
            get {
                if (this.flowThumbnail == null)
                    return 3;
                else
                    return flowThumbnail.Columns;
            }
            set {
                // Column counts get the same guard: zero or less leaves the current value in
                // place.
                if (value <= 0)
                    return;

                if (this.flowThumbnail == null)
                    return;
                else
                    flowThumbnail.Columns = value;
            }
        }

        /// <summary>
        /// 設定或是取得 flow 的 控制項映射陣列
        /// </summary>
        [Description("Gets the control collection from the flow table."),
        Category("ThumbnailPanel")]
        public Control.ControlCollection FlowCollection {
            // This hands out the flow table's live collection. Adding or removing through it goes
            // around Add and Remove here, so no Invalidate is made on this panel.
            get {
                if (this.flowThumbnail == null)
                    return null;
                else
                    return this.flowThumbnail.Controls;
            }
        }        
        #endregion

        #region Method
        /// <summary>
        /// 設定或是取得 flow 的控制項
        /// </summary>
        public Control GetControl(int index) {
            // The index is checked against the live count, e.g. with 4 controls indexes 0 to 3
            // return a control, while -1 or 4 give null instead of an exception.
            if (this.flowThumbnail == null)
                return null;
            else if (this.flowThumbnail.Controls == null)
                return null;
            else if ((index < 0) | (index >= this.flowThumbnail.Controls.Count))
                return null;
            else
                return this.flowThumbnail.Controls[index];
        }
        /// <summary>
        /// 加入新的物件
        /// </summary>
        /// <param name="cToAdd">要被加入的控制項物件</param>
        public virtual void Add(Control cToAdd) {
            // Null controls are ignored, which also lets AddRange skip null entries in its array.
            if (cToAdd == null) return;

            if (this.flowThumbnail == null)
                return;

            // The flow table places the new item, and then this panel is invalidated so it
            // repaints.
            this.flowThumbnail.Add(cToAdd);
            this.Invalidate();
        }
        /// <summary>
        /// 加入新的物件
        /// </summary>
        /// <param name="cToAdd">要被加入的控制項物件</param>
        public virtual void AddRange(Control[] cToAdd) {
            if (cToAdd == null) return;

            if (this.flowThumbnail == null)
                return;

            // Each element goes through Add, so every one is null-checked and each causes its own
            // Invalidate.
            foreach (Control c in cToAdd) {
                Add(c);
            }
        }
        /// <summary>
        /// 移除物件
        /// </summary>
        /// <param name="cToRemove">要被移除的物件</param>
        public virtual void Remove(Control cToRemove) {
            if (cToRemove == null) return;

            if (this.flowThumbnail == null)
                return;

            // Unlike Add, no Invalidate follows the removal.
            this.flowThumbnail.Remove(cToRemove);
        }
        /// <summary>
        /// 清除所有控制項
        /// </summary>
        public virtual void Clear() {
            if (this.flowThumbnail == null)
                return;

            // After the table is emptied, and only when AutoScroll is on, the bar for the current
            // flow direction is hidden and its row or column offset is reset to 0.
            this.flowThumbnail.Clear();
            if (this.AutoScroll)
                CheckScrollVisible(false, 0);
        }
        /// <summary>
        /// 確認控制項是否存在
        /// </summary>
        /// <param name="cContains">被確認的控制項</param>
        /// <returns>若存在則回傳 true</returns>
        public bool Contains(Control cContains) {
            // A null argument is passed on to the flow table as it is; only a missing flow table
            // gives false here.
            if (this.flowThumbnail == null)
                return false;
            else
                return this.flowThumbnail.Contains(cContains);
        }
        /// <summary>
        /// 強制更新整個畫面
        /// </summary>
        public override void Refresh() {
            // From another thread the call is sent again with Invoke, which blocks until the UI
            // thread has run this same method; there InvokeRequired is false and the base refresh
            // runs.
            if (this.InvokeRequired) {
                RefreshCallback d = new RefreshCallback(this.Refresh);
                this.Invoke(d);
            } else {
                base.Refresh();
            }
        }
        #endregion

        #region Scroll
        private delegate void ScrollCallback(int iVerticalIncrement, int iHorizontalIncrement);
        /// <summary>
        /// 滾動更新
        /// </summary>
        /// <param name="iHorizontalIncrement">横向滾動條增量</param>
        /// <param name="iVerticalIncrement">縱向滾動條增量</param>
        public void Scroll(int iHorizontalIncrement, int iVerticalIncrement) {
            // Off the UI thread the arguments are passed in the order Scroll declares them,
            // horizontal then vertical, and the call blocks until the UI thread has handled it.
            if (this.InvokeRequired) {
                ScrollCallback d = new ScrollCallback(Scroll);
                this.Invoke(d, new object[] { iHorizontalIncrement, iVerticalIncrement });
            } else {
                // Hidden sliders and zero increments are skipped, so only a direction that
                // currently shows a bar can move.
                if (hSlider != null && hSlider.Visible && iHorizontalIncrement != 0) {
                    // The old and new value are taken before Value changes, e.g. Value 2 with
                    // increment 3 gives 2 and 5. SmallIncrement is used because the Scroll
                    // handlers drop ThumbPosition events.
                    hSlider.ScrollSlider(ScrollEventType.SmallIncrement, hSlider.Value, hSlider.Value + iHorizontalIncrement);
                    hSlider.Value += iHorizontalIncrement;
                }
                if (vSlider != null && vSlider.Visible && iVerticalIncrement != 0) {
                    // The vertical slider follows the same sequence; its Scroll handler,
                    // vSlider_Scroll, shifts CurrentRows by new minus old.
                    vSlider.ScrollSlider(ScrollEventType.SmallIncrement, vSlider.Value, vSlider.Value + iVerticalIncrement);
                    vSlider.Value += iVerticalIncrement;
                }
            }
        }
        /// <summary>
        /// 檢查 scroll bar 是否應該顯示
        /// </summary>
        /// <param name="bVisible">讓 scroll bar 顯示或是隱藏</param>
        /// <param name="iCount">總共會顯示的 Cell 數量</param>
        private void CheckScrollVisible(bool bVisible, int iCount) {
            // This runs from the flow table's ScrollVisible event and from Clear. It does nothing
            // without the flow table, without both sliders, or with AutoScroll off.
            if (this.flowThumbnail == null)
                return;

            if (vSlider == null | hSlider == null) return;

            if (!this.AutoScroll) return;
            // Row-wise flows, left-to-right or right-to-left, overflow downward and get the
            // vertical slider; top-down and bottom-up flows get the horizontal one.
            if (flowThumbnail.FlowDirection == FlowDirection.LeftToRight | flowThumbnail.FlowDirection == FlowDirection.RightToLeft) {
                if (bVisible) {
                    // A bar that appears again starts at its minimum instead of at an old
                    // position.
                    if (!vSlider.Visible)
                        vSlider.Value = vSlider.Minimum;

                    // Adding the flag through the property runs ChangeScrolls only when the flag
                    // was missing, e.g. Horizontal becomes Both, while Both stays Both.
                    Scrolls = _scrolls | ScrollBars.Vertical;
                    // The range ends at iCount - 1, e.g. a report of 6 gives Maximum 5.
                    vSlider.Maximum = iCount - 1;

                } else {
                    // With the bar gone, the table goes back to its first row, so no rows stay
                    // scrolled out of reach.
                    flowThumbnail.CurrentRows = 0;
                    // The flag is removed only if it is set. ScrollBars uses 1 for Horizontal and
                    // 2 for Vertical, so subtracting 2 from Both (3) leaves Horizontal, and from
                    // Vertical it leaves None.
                    if ((Convert.ToInt32(_scrolls) & Convert.ToInt32(ScrollBars.Vertical)) > 0)
                        Scrolls = _scrolls - Convert.ToInt32(ScrollBars.Vertical);
                }
            } else {
                if (bVisible) {
                    if (!hSlider.Visible)
                        hSlider.Value = hSlider.Minimum;

                    Scrolls = _scrolls | ScrollBars.Horizontal;
                    hSlider.Maximum = iCount - 1;

                } else {
                    // Column-wise flows do the same: the table goes back to the first column, then
                    // the Horizontal flag (1) is removed if present, e.g. Both becomes Vertical.
                    flowThumbnail.CurrentColumns = 0;
                    if ((Convert.ToInt32(_scrolls) & Convert.ToInt32(ScrollBars.Horizontal)) > 0)
                        Scrolls = _scrolls - Convert.ToInt32(ScrollBars.Horizontal);
                }
            }
        }
        #endregion

        #region ChangeScrolls
        private void ChangeScrolls() {
            // This needs both sliders and the layout table, and returns quietly while any of the
            // three is missing.
            if (this.hSlider == null) return;

            if (this.vSlider == null) return;

            if (this.tabThumbnail == null) return;

            // The second row holds hSlider and the second column holds vSlider, so a hidden bar
            // also has its track size set to 0 and the flow table's cell grows into that space.
            // Only the four defined ScrollBars values are matched.
            if (_scrolls == ScrollBars.None) {
                this.hSlider.Visible = false;
                this.vSlider.Visible = false;
                this.tabThumbnail.RowStyles[1].Height = 0;
                this.tabThumbnail.ColumnStyles[1].Width = 0;
            } else if (_scrolls == ScrollBars.Both) {
                this.hSlider.Visible = true;
                this.vSlider.Visible = true;
                // Shown bars use the ScrollSize width, e.g. 10 gives a 10-pixel bottom row and
                // right column.
                this.tabThumbnail.RowStyles[1].Height = _scrollLength;
                this.tabThumbnail.ColumnStyles[1].Width = _scrollLength;
            } else if (_scrolls == ScrollBars.Vertical) {
                this.hSlider.Visible = false;
                this.vSlider.Visible = true;
                this.tabThumbnail.RowStyles[1].Height = 0;
                this.tabThumbnail.ColumnStyles[1].Width = _scrollLength;
            } else if (_scrolls == ScrollBars.Horizontal) {
                this.hSlider.Visible = true;
                this.vSlider.Visible = false;
                this.tabThumbnail.RowStyles[1].Height = _scrollLength;
                this.tabThumbnail.ColumnStyles[1].Width = 0;
            }

            // ForceRezise is called after every change to the track sizes, as after each resize
            // below, because the area left for the flow table has changed.
            if (this.flowThumbnail != null)
                flowThumbnail.ForceRezise();
        }
        #endregion

        #region Resize
        protected override void OnResize(EventArgs eventargs) {
            // Base handling, including raising the Resize event, runs before the flow table gets
            // its ForceRezise call.
            base.OnResize(eventargs);

            if (this.flowThumbnail == null)
                return;

            flowThumbnail.ForceRezise();
        }
        #endregion

        /// <summary>
        /// This runs when the docked layout table changes size, which follows this panel's own
        /// resizes, so ForceRezise may be called twice for one size change.
        /// </summary>
        private void tabThumbnail_Resize(object sender, EventArgs e) {
            if (this.flowThumbnail == null)
                return;

            flowThumbnail.ForceRezise();
        }

        /// <summary>
        /// The flow table reports here whether its content needs a bar and how many positions it
        /// has; CheckScrollVisible decides which slider that means.
        /// </summary>
        private void flowThumbnail_ScrollVisible(bool bVisible, int iCount) {
            CheckScrollVisible(bVisible, iCount);
        }

        private void hSlider_Scroll(object sender, ScrollEventArgs e) {
            if (this.flowThumbnail == null)
                return;

            // Events with no movement, and ThumbPosition events, are ignored; only the other event
            // types move the table.
            if (e.NewValue == e.OldValue)
                return;

            if (e.Type == ScrollEventType.ThumbPosition)
                return;

            // The table moves by the difference, not to the absolute value, e.g. 3 to 5 adds 2 to
            // CurrentColumns and 5 to 4 subtracts 1.
            int tempChages = e.NewValue - e.OldValue;

            flowThumbnail.CurrentColumns += tempChages;
        }

        private void hSlider_ValueChanged(object sender, EventArgs e) {

        }

        private void vSlider_Scroll(object sender, ScrollEventArgs e) {
            if (this.flowThumbnail == null)
                return;

            if (e.NewValue == e.OldValue)
                return;

            if (e.Type == ScrollEventType.ThumbPosition)
                return;

            // Rows follow the same rule, e.g. a slider step from 0 to 1 advances CurrentRows by
            // one.
            int tempChages = e.NewValue - e.OldValue;

            flowThumbnail.CurrentRows += tempChages;
        }

        private void vSlider_ValueChanged(object sender, EventArgs e) {

        }
    }
}

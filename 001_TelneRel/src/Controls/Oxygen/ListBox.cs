/*
 * Draws a scrollable, owner-painted list over an IList set through DataSource, turning each item
 * into display text by DisplayMember or ToString. DataSource, DropDown and the wheel and arrow
 * handlers move the first visible index through ChangeCurrentIndex. ChangeCurrentIndex clamps that
 * index, decides which arrow rows are shown and repositions the scroll thumb. GetItemRectangle,
 * DrawItems and OnMouseMove then use that index and the arrow flags to map screen rows to items.
 * ResizeControl builds the layout rectangles, and it must run after any size or border change so
 * that hit testing and painting agree. The selection follows the pointer and is reported through
 * SelectedIndexChanged.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Linq;
using System.Windows.Forms;
using System.Collections;
using System.ComponentModel;
using System.Reflection;
using TelneRel;

namespace TelneRel.Controls.Oxygen
{
    /// <summary>
    /// When arrowUp is set, the top row holds the up arrow and items start one row lower; when
    /// arrowDown is set, the bottom row holds the down arrow. ParentColor fills the corners outside
    /// the rounded body and BackColor fills the body.
    /// </summary>
    [Serializable]
    [Designer(typeof(ListBoxDesigner))]
    [ToolboxBitmap(typeof(System.Windows.Forms.ListBox))]
    [DefaultEvent("SelectedIndexChanged")]
    [DefaultProperty("Name")]
    public class ListBox : UserControl, IParentColor, IBackColor
    {
        /// <summary>
        /// Estimated pixel width of the widest display text, never less than Width once computed;
        /// it is -1 until FillDisplayValues first runs. DropDown widens the control to it.
        /// </summary>
        int displayItemsWidth = -1;
        private string _displayMember = string.Empty;
        /// <summary>
        /// The bound list itself, not a copy: DataSource and Items return this same reference, and
        /// MoveItem edits it in place.
        /// </summary>
        private IList _items = null;
        /// <summary>
        /// Display text per item, index-aligned with _items; null when there is no list.
        /// </summary>
        private List<string> _displayItems = null;
        /// <summary>
        /// Height of each row in pixels, shared by item rows and arrow rows; only DropDown changes
        /// it.
        /// </summary>
        private int itemHeight = 25;

        /// <summary>
        /// Scroll thumb bounds; Empty when every item fits.
        /// </summary>
        private Rectangle scrollRectangle = Rectangle.Empty;
        /// <summary>
        /// Set while the pointer is inside and after wheel or arrow scrolling; the thumb is painted
        /// only while it is true.
        /// </summary>
        private bool scrollVisible = false;

        /// <summary>
        /// Covers the whole client area and frames the rounded body; the arrow areas below are the
        /// top and bottom rows, inset by border.
        /// </summary>
        private Rectangle toggleArea = Rectangle.Empty;
        private Rectangle arrowUpArea = Rectangle.Empty;
        private Rectangle arrowDownArea = Rectangle.Empty;

        /// <summary>
        /// -1 means no selection.
        /// </summary>
        private int _selectedIndex = -1;
        /// <summary>
        /// Index of the first item shown, kept between 0 and Count - _maxItems by
        /// ChangeCurrentIndex.
        /// </summary>
        private int _currentIndex = 0;
        /// <summary>
        /// Number of rows the scroll range is measured against; DataSource sets it from Height and
        /// DropDown sets it directly.
        /// </summary>
        private int _maxItems = 0;


        private bool arrowUpHover = false;
        private bool arrowDownHover = false;
        /// <summary>
        /// Whether items are hidden above or below; each shown arrow takes one row away from the
        /// item rows.
        /// </summary>
        private bool arrowUp = false;
        private bool arrowDown = false;


        /*
         * The event triggered when the selected index change.
         */
        [Category("Behavior")]
        [Description("Occurs when selected index changed.")]
        public event EventHandler SelectedIndexChanged;

        /// <summary>
        /// The event triggered when the data source change.
        /// </summary>
        [Category("Behavior")]
        [Description("Occurs when data source changed.")]
        public event EventHandler DataSourceChanged;

        /// <summary>
        /// The event triggered when the display member change
        /// </summary>
        [Category("Behavior")]
        [Description("Occurs when display member changed.")]
        public event EventHandler DisplayMemberChanged;


        #region Variables

        /// <summary>
        /// Outline pen width, and the inset of the rounded body and of the rows.
        /// </summary>
        private int border = 2;
        private Color highlightColor = Color.White;
        /// <summary>
        /// Diameter of the rounded corners.
        /// </summary>
        private int thickness = 5;
        #endregion

        #region Properties

        /// <summary>
        /// Border
        /// </summary>
        [Category("ListBox")]
        [Description("Gets or sets the listbox border size value.")]
        public int Border
        {
            get
            {
                return border;
            }
            set
            {
                if (border == value)
                    return;
                // Negative values and values over half the width or height are ignored without
                // error; with Height 25 the largest accepted border is 12.
                if (value < 0)
                    return;
                if (value > Height / 2 | value > Width / 2)
                    return;
                border = value;
                // The arrow areas and the thumb depend on border, so layout is rebuilt before
                // repainting.
                ResizeControl();
                Invalidate();
            }
        }

        /// <summary>
        /// Color
        /// </summary>
        [Category("ListBox")]
        [Description("Gets or sets the item selected color.")]
        public Color HighlightColor
        {
            get
            {
                return highlightColor;
            }
            set
            {
                if (highlightColor == value)
                    return;
                highlightColor = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Thickness
        /// </summary>
        [Category("ListBox")]
        [Description("Gets or sets the listbox thickness value.")]
        public int Thickness
        {
            get
            {
                return thickness;
            }
            set
            {
                if (thickness == value)
                    return;
                // No upper bound is checked; only the corner arcs in DrawListBox read it.
                if (value < 0)
                    return;
                thickness = value;
                ResizeControl();
                Invalidate();
            }
        }

        /// <summary>
        /// Gets the listbox items.
        /// </summary>
        [Category("ListBox")]
        [Description("Gets the combo items.")]
        [Browsable(false)]
        public IList Items
        {
            // Same list as DataSource; null when DataSource was given a value that is not an
            // IList.
            get { return _items; }
        }

        /// <summary>
        /// Painted over the whole client area before the body, so it shows only in the rounded
        /// corners; Panel sets it to its own BackColor.
        /// </summary>
        private Color parentColor = Color.Black;
        [Category("Design")]
        [Description("Gets or sets the parent button color.")]
        public Color ParentColor
        {
            get { return parentColor; }
            set
            {
                if (parentColor == value)
                    return;
                parentColor = value;
                Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the listbox data source.
        /// </summary>
        [DefaultValue(null)]
        [RefreshProperties(RefreshProperties.Repaint)]
        [AttributeProvider(typeof(IListSource))]
        [Category("ListBox")]
        [Description("Gets or sets the combo data source.")]
        [Browsable(true)]
        public object DataSource
        {
            get
            {
                return _items;
            }

            set
            {
                // Any exception in these steps is swallowed and the remaining steps are skipped,
                // but the selection reset and event below still run.
                try
                {
                    // Anything not implementing IList, such as an IListSource, becomes null and
                    // the list shows nothing.
                    _items = value as IList;
                    // When items overflow, one row is given up: with Height 150 and itemHeight 25,
                    // _maxItems is 6, then 5 when there are more than 6 items.
                    _maxItems = Height / itemHeight;
                    if (_items != null && _items.Count > _maxItems && _maxItems > 1)
                        _maxItems--;
                    // Keeps the previous selection index as the first row where possible, clamped
                    // to the new list's range.
                    ChangeCurrentIndex(_selectedIndex);
                    ScrollRectangle();
                    FillDisplayValues();
                }
                catch
                {
                }

                // Goes through the setter, so it does nothing for a null or empty list and raises
                // SelectedIndexChanged only when the index was not already 0.
                SelectedIndex = 0;
                // Raised on every assignment, even when the same list is assigned again.
                OnDataSourceChanged(this, EventArgs.Empty);
            }
        }
        /// <summary>
        /// Display member.
        /// </summary>
        [DefaultValue("")]
        [Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design", typeof(System.Drawing.Design.UITypeEditor))]
        [TypeConverter("System.Windows.Forms.Design.DataMemberFieldConverter, System.Design")]
        [Category("ListBox")]
        [Description("Gets or sets the combo data source display member.")]
        [Browsable(true)]
        public string DisplayMember
        {
            get
            {
                return _displayMember;
            }
            set
            {
                // String.Compare treats null and empty as different, so switching between them
                // still rebuilds the texts.
                if (String.Compare(_displayMember, value) == 0)
                    return;
                _displayMember = value;
                FillDisplayValues();
                OnDisplayMemberChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Gets or sets the listbox selected item index.
        /// </summary>
        [Category("ListBox")]
        [Description("Gets or sets the listbox selected item index.")]
        [Browsable(false)]
        public int SelectedIndex
        {
            get
            {
                return _selectedIndex;
            }
            set
            {
                if (_items == null)
                    return;
                if (_items.Count == 0)
                    return;
                // DataSource returns _items, which is non-null at this point, so -1 is never
                // accepted here; only OnMouseMove clears the selection, by writing the field.
                if (DataSource != null && value == -1)
                    return;
                // Out-of-range values are ignored silently. A valid new value raises
                // SelectedIndexChanged and repaints, and a repeated value does nothing.
                if (value <= _items.Count - 1 && !(value < -1))
                {
                    if (_selectedIndex == value)
                        return;
                    _selectedIndex = value;
                    OnSelectedIndexChanged(this, EventArgs.Empty);
                    Invalidate();
                }
            }
        }
        [Category("ListBox")]
        [Description("Gets or sets the listbox selected item.")]
        [Browsable(false)]
        public object SelectedItem
        {
            get
            {
                if (_items == null)
                    return null;
                // Null when there is no list or no selection.
                if (_selectedIndex < 0 | _selectedIndex >= _items.Count)
                    return null;
                return _items[_selectedIndex];
            }
            set
            {
                if (value == null)
                    return;
                bool found = false;
                if (_items != null)
                {
                    // The first pass matches by reference, so an equal but distinct object is not
                    // found here.
                    for (int i = 0; i < _items.Count; i++)
                    {
                        if (_items[i] == value)
                        {
                            SelectedIndex = i;
                            found = true;
                            break;
                        }
                    }
                }
                if (found)
                    return;
                // The second pass compares ToString of the value with the display texts using
                // case- and culture-sensitive String.Compare. The first match wins, and with no
                // match the selection stays as it was.
                string txt = value.ToString();
                if (_displayItems != null)
                {
                    for (int i = 0; i < _displayItems.Count; i++)
                    {
                        if (String.Compare(_displayItems[i], txt) == 0)
                        {
                            SelectedIndex = i;
                            found = true;
                            break;
                        }
                    }
                }
            }
        }

        #endregion
        #region Public

        public ListBox()
            : base()
        {
            DoubleBuffered = true;
            // Starts with an empty array, so Items and DataSource are non-null before any binding.
            _items = new string[0];
            parentColor = Color.Black;
            BackColor = Color.Black;
            ForeColor = Color.Black;

            Size = new Size(90, 25);
            toggleArea = Rectangle.Empty;
            arrowUpArea = Rectangle.Empty;
            arrowDownArea = Rectangle.Empty;

            border = 2;
            thickness = 5;
            // Stays 1 until DataSource or DropDown sets it.
            _maxItems = 1;
        }

        #endregion

        #region Overrides

        protected override void OnHandleCreated(EventArgs e)
        {
            // Layout is built once the handle exists, from the size the control has by then.
            base.OnHandleCreated(e);

            ResizeControl();
            Invalidate();
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            Graphics graphics = e.Graphics;
            // Rendering settings are changed on the shared Graphics, so its state is saved here
            // and restored in finally.
            GraphicsState gs = graphics.Save();

            try
            {
                graphics.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;
                graphics.InterpolationMode = InterpolationMode.HighQualityBilinear;
                graphics.CompositingQuality = CompositingQuality.HighQuality;
                graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
                graphics.SmoothingMode = SmoothingMode.AntiAlias;
                // The parent color goes first, then the body, arrows, thumb and text, each layer
                // drawn over the earlier ones.
                graphics.Clear(parentColor);

                DrawListBox(ref graphics);
                DrawArrows(ref graphics);
                DrawScroll(ref graphics);
                DrawItems(ref graphics);
            }
            finally
            {
                if (graphics != null && gs != null)
                    graphics.Restore(gs);
            }

            graphics = null;
            gs = null;
        }
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            ResizeControl();
            Invalidate();
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);

            // Scrolls half a page per wheel event whatever the Delta size. With _maxItems 6 and
            // _currentIndex 4, up asks for 1 and down for 7, and ChangeCurrentIndex then clamps
            // the request.
            int value = e.Delta > 0 ? _currentIndex - _maxItems / 2 : _currentIndex + _maxItems / 2;
            ChangeCurrentIndex(value);
            scrollVisible = true;
            Invalidate(true);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            // The thumb is hidden when the pointer leaves and shown again on enter.
            scrollVisible = false;
            Invalidate(true);
        }


        protected override void OnMouseEnter(EventArgs e)
        {
            base.OnMouseEnter(e);
            scrollVisible = true;
            Invalidate(true);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // Hover selects items: the selection follows the pointer over the visible rows and is
            // cleared, with SelectedIndexChanged, when the pointer is over none of them.
            arrowUpHover = false;
            arrowDownHover = false;
            if (_items == null)
                return;

            Point point = PointToClient(MousePosition);
            // Number of arrow rows shown (0, 1 or 2). The loop matches DrawItems and covers
            // _maxItems - index + 1 rows starting at _currentIndex.
            int index = (arrowUp & arrowDown) ? 2 : (arrowUp | arrowDown) ? 1 : 0;
            for (int i = _currentIndex; !(i > _maxItems + _currentIndex - index); i++)
            {
                // Rows past the last item can still get a rectangle, but the SelectedIndex setter
                // ignores those indices.
                if (GetItemRectangle(i).Contains(point))
                {
                    SelectedIndex = i;
                    // Returning here leaves both hover flags false, and repainting is left to the
                    // SelectedIndex setter.
                    return;
                }
            }
            // Written to the field directly because the setter refuses -1.
            if (_selectedIndex != -1)
            {
                _selectedIndex = -1;
                OnSelectedIndexChanged(this, EventArgs.Empty);
            }

            // Arrow hover is checked only when no item row is under the pointer.
            arrowUpHover = arrowUpArea.Contains(point);
            arrowDownHover = arrowDownArea.Contains(point);
            Invalidate(true);
        }
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);

            if (_items == null)
                return;
            if (!(e.Button == MouseButtons.Left))
                return;
            Point pt = PointToClient(MousePosition);

            // On the up arrow, a _currentIndex of 2 or less first drops by one, so the step is
            // two. From 2 the request is 0; from 5 it is 4.
            if (arrowUpArea.Contains(pt))
            {
                if (!(_currentIndex > 2))
                    _currentIndex--;
                ChangeCurrentIndex(_currentIndex - 1);
                scrollVisible = true;
            }
            else if (arrowDownArea.Contains(pt))
            {
                // On the down arrow, the request from 0 is 2, otherwise it is one more than the
                // current index; ChangeCurrentIndex clamps both cases.
                if (_currentIndex == 0)
                    _currentIndex++;
                ChangeCurrentIndex(_currentIndex + 1);
                scrollVisible = true;
            }
            else
            {
                // A click anywhere else hides the thumb and returns without repainting.
                scrollVisible = false;
                return;
            }
            Invalidate(true);
        }

        #endregion

        #region Protected

        /// <summary>
        /// Protected virtual raisers; an override that does not call base suppresses its event.
        /// </summary>
        protected virtual void OnSelectedIndexChanged(object sender, EventArgs e)
        {
            if (SelectedIndexChanged != null)
                SelectedIndexChanged(sender, e);
        }

        protected virtual void OnDataSourceChanged(object sender, EventArgs e)
        {
            if (DataSourceChanged != null)
                DataSourceChanged(sender, e);
        }

        protected virtual void OnDisplayMemberChanged(object sender, EventArgs e)
        {
            if (DisplayMemberChanged != null)
                DisplayMemberChanged(sender, e);
        }

        #endregion

        #region Public

        /// <summary>
        /// Sizes the control for a popup. Width is the larger of the estimated text width and
        /// width, and height fits up to maxItems rows plus 3 pixels, plus one more row when items
        /// overflow. With 10 items, iHeight 20 and maxItems 5 the height is 100 + 3 + 20 = 123;
        /// with 3 items it is 60 + 3 = 63.
        /// </summary>
        public void DropDown(int width, int iHeight, int maxItems)
        {
            if (_items == null)
                return;
            _maxItems = maxItems;
            // _maxItems must be assigned first because ChangeCurrentIndex clamps against it.
            ChangeCurrentIndex(_selectedIndex);
            // displayItemsWidth reflects the last FillDisplayValues run and is -1 before any run.
            Width = displayItemsWidth > width ? displayItemsWidth : width;
            itemHeight = iHeight;
            if (_items.Count > 0)
            {
                bool moreItems = _items.Count > _maxItems;
                int maxHeight = 0;
                int i = 0;
                int subHeight = 0;
                int newHeight = 0;
                foreach (object item in _items)
                {
                    // newHeight ends as iHeight and subHeight as iHeight times min(Count,
                    // maxItems); the larger of the two is used, so a maxItems of 0 still gives one
                    // row.
                    if (newHeight < iHeight)
                        newHeight = iHeight;
                    maxHeight += iHeight;
                    if (!(i > maxItems - 1))
                    {
                        subHeight = maxHeight;
                    }
                    i++;
                }
                if (subHeight > newHeight)
                    Height = subHeight + 3 + (moreItems ? iHeight : 0);
                else
                    Height = newHeight + 3 + (moreItems ? iHeight : 0);
            }
            else
            {
                // An empty list falls back to the default 25-pixel height.
                Height = 25;
            }
            ResizeControl();
            // Refresh rebuilds the display texts before repainting.
            Refresh();
        }

        public Rectangle GetItemRectangle(int index)
        {
            Rectangle rectangle = Rectangle.Empty;
            if (_items == null)
                return rectangle;
            // Converts an item index to a row: its offset from the first visible item, plus one
            // when the up arrow row is shown. With itemHeight 25, _currentIndex 3 and the up arrow
            // shown, index 3 maps to row 1 at y 25.
            int value = index - _currentIndex;
            value += (arrowUp ? 1 : 0);
            // Negative rows and rows at or past Count return Empty.
            if (value < 0 | value >= _items.Count)
                return rectangle;

            rectangle = new Rectangle(border, (itemHeight) * value, Width - border, itemHeight);
            return rectangle;
        }

        public string GetItemText(int index)
        {
            if (_displayItems == null)
                return string.Empty;
            // Empty string for any index outside the display texts, so DrawItems draws rows past
            // the end as blank.
            if (index < 0 | index >= _displayItems.Count)
                return string.Empty;

            return _displayItems[index];
        }

        public override void Refresh()
        {
            // Rebuilds the texts so changes inside the bound list or its items show after Refresh.
            FillDisplayValues();
            base.Refresh();
        }

        /// <summary>
        /// Removes the item and inserts it at to, within the bound list itself, which must support
        /// RemoveAt and Insert. Moving from 1 to 3 in [a, b, c, d] gives [a, c, d, b]. Out-of-range
        /// indices and null items are ignored; afterwards the moved item is selected.
        /// </summary>
        public void MoveItem(int from, int to)
        {
            if (_items == null)
                return;
            if (from < 0 | from > _items.Count - 1 | to < 0 | to > _items.Count - 1)
                return;

            object item = _items[from];
            if (item == null)
                return;
            _items.RemoveAt(from);
            _items.Insert(to, item);
            SelectedIndex = to;
            Refresh();
        }

        #endregion

        #region Private

        private void ScrollRectangle()
        {
            if (_items == null || !(_items.Count > _maxItems))
                scrollRectangle = Rectangle.Empty;
            else
            {
                // One thumb position per possible first visible index. With Height 150, 10 items
                // and _maxItems 5 there are 6 positions and the thumb is 25 pixels tall.
                int _scrollItems = _items.Count - _maxItems + 1;
                int height = _scrollItems > 0 ? Height / _scrollItems : Height;
                int num = height * _currentIndex + border + 1;
                // Keeps the thumb inside the bottom edge. In that example, _currentIndex 5 gives
                // 128, which is moved up to 150 - 25 - 2 - 1 = 122.
                if (!(num < Height - height))
                    num = Height - height - border - 1;
                // A 3-pixel-wide bar just inside the right border.
                scrollRectangle = new Rectangle(Width - border - 4, num, 3, height);
            }
        }

        private void ChangeCurrentIndex(int value)
        {
            if (_items == null)
                return;
            _currentIndex = value;
            // The upper bound is applied before the lower one, so when every item fits (Count -
            // _maxItems below 0) the result is 0. With 10 items and _maxItems 5, a request of 8
            // becomes 5.
            if (_currentIndex > _items.Count - _maxItems)
                _currentIndex = _items.Count - _maxItems;
            if (_currentIndex < 0)
                _currentIndex = 0;
            // Arrows show exactly when items remain hidden below or above the first visible one.
            arrowDown = _currentIndex < _items.Count - _maxItems;
            arrowUp = _currentIndex > 0;
            ScrollRectangle();
        }

        private void ResizeControl()
        {
            // Must run after any change of size, border or item height, because hit testing and
            // painting read these rectangles.
            toggleArea = new Rectangle(0, 0, Width, Height);
            arrowUpArea = new Rectangle(border, border, Width - border, itemHeight);
            arrowDownArea = new Rectangle(border, Height - itemHeight - border, Width - border, itemHeight);
            ScrollRectangle();
        }


        /// <summary>
        /// Draw combo.
        /// </summary>
        /// <param name="g"></param>
        private void DrawListBox(ref Graphics g)
        {
            if (g == null)
                return;

            using (GraphicsPath path = new GraphicsPath())
            {
                // Builds a rounded rectangle whose corner arcs have diameter thickness, inset by
                // half the border so that a pen of width border stays inside the client area.
                path.AddArc(new Rectangle(this.toggleArea.X + border / 2, this.toggleArea.Y + border / 2, thickness, thickness), 180f, 90f);
                path.AddLine(this.toggleArea.X + thickness / 2, this.toggleArea.Y + border / 2, this.toggleArea.X + this.toggleArea.Width - thickness / 2, this.toggleArea.Y + border / 2);
                path.AddArc(new Rectangle(this.toggleArea.X + this.toggleArea.Width - thickness - border / 2, this.toggleArea.Y + border / 2, thickness, thickness), 270f, 90f);
                path.AddLine(this.toggleArea.X + this.toggleArea.Width - border / 2, this.toggleArea.Y + thickness / 2, this.toggleArea.X + this.toggleArea.Width - border / 2, this.toggleArea.Y + this.toggleArea.Height - thickness / 2 - border / 2);
                path.AddArc(new Rectangle(this.toggleArea.X + this.toggleArea.Width - thickness - border / 2, this.toggleArea.Y + this.toggleArea.Height - thickness - border / 2, thickness, thickness), 0f, 90f);
                path.AddLine(this.toggleArea.X + this.toggleArea.Width - thickness / 2, this.toggleArea.Y + this.toggleArea.Height - border / 2, this.toggleArea.X + thickness / 2, this.toggleArea.Y + this.toggleArea.Height - border / 2);
                path.AddArc(new Rectangle(this.toggleArea.X + border / 2, this.toggleArea.Y + this.toggleArea.Height - thickness - border / 2, thickness, thickness), 90f, 90f);
                path.AddLine(this.toggleArea.X + border / 2, this.toggleArea.Y + this.toggleArea.Height - thickness / 2 - border / 2, this.toggleArea.X + border / 2, this.toggleArea.Y + thickness / 2);

                using (SolidBrush brush = new SolidBrush(BackColor))
                {
                    g.FillPath(brush, path);
                }
            }
            // The outline is drawn as separate arcs and lines in a darker shade of BackColor, and
            // only when border is above 0.
            if (border > 0)
            {
                using (Pen pen = new Pen(ControlPaint.Dark(BackColor), (float)border))
                {
                    g.DrawArc(pen, new Rectangle(this.toggleArea.X + border / 2, this.toggleArea.Y + border / 2, thickness, thickness), 180f, 90f);
                    g.DrawLine(pen, this.toggleArea.X + thickness / 2, this.toggleArea.Y + border / 2, this.toggleArea.X + this.toggleArea.Width - thickness / 2, this.toggleArea.Y + border / 2);
                    g.DrawArc(pen, new Rectangle(this.toggleArea.X + this.toggleArea.Width - thickness - border / 2, this.toggleArea.Y + border / 2, thickness, thickness), 270f, 90f);
                    g.DrawLine(pen, this.toggleArea.X + this.toggleArea.Width - border / 2, this.toggleArea.Y + thickness / 2, this.toggleArea.X + this.toggleArea.Width - border / 2, this.toggleArea.Y + this.toggleArea.Height - thickness / 2 - border / 2);
                    g.DrawArc(pen, new Rectangle(this.toggleArea.X + this.toggleArea.Width - thickness - border / 2, this.toggleArea.Y + this.toggleArea.Height - thickness - border / 2, thickness, thickness), 0f, 90f);
                    g.DrawLine(pen, this.toggleArea.X + this.toggleArea.Width - thickness / 2, this.toggleArea.Y + this.toggleArea.Height - border / 2, this.toggleArea.X + thickness / 2, this.toggleArea.Y + this.toggleArea.Height - border / 2);
                    g.DrawArc(pen, new Rectangle(this.toggleArea.X + border / 2, this.toggleArea.Y + this.toggleArea.Height - thickness - border / 2, thickness, thickness), 90f, 90f);
                    g.DrawLine(pen, this.toggleArea.X + border / 2, this.toggleArea.Y + this.toggleArea.Height - thickness / 2 - border / 2, this.toggleArea.X + border / 2, this.toggleArea.Y + thickness / 2);
                }
            }
        }
        private void DrawArrows(ref Graphics g)
        {
            if (g == null)
                return;
            if (_items == null)
                return;
            if (arrowUp)
            {
                // Each arrow is a chevron 8 pixels wide and 5 tall centered in its row, drawn with
                // a pen of width border, in highlightColor while hovered.
                using (Pen pen = new Pen((arrowUpHover ? highlightColor : this.ForeColor), (float)border))
                {
                    g.DrawLine(pen, arrowUpArea.X + arrowUpArea.Width / 2 - 4, arrowUpArea.Y + arrowUpArea.Height / 2 + 3, arrowUpArea.X + arrowUpArea.Width / 2, arrowUpArea.Y + arrowUpArea.Height / 2 - 2);
                    g.DrawLine(pen, arrowUpArea.X + arrowUpArea.Width / 2, arrowUpArea.Y + arrowUpArea.Height / 2 - 2, arrowUpArea.X + arrowUpArea.Width / 2 + 4, arrowUpArea.Y + arrowUpArea.Height / 2 + 3);
                }
            }
            if (arrowDown)
            {
                using (Pen pen = new Pen((arrowDownHover ? highlightColor : this.ForeColor), (float)border))
                {
                    g.DrawLine(pen, arrowDownArea.X + arrowDownArea.Width / 2 - 4, arrowDownArea.Y + arrowDownArea.Height / 2 - 2, arrowDownArea.X + arrowDownArea.Width / 2, arrowDownArea.Y + arrowDownArea.Height / 2 + 3);
                    g.DrawLine(pen, arrowDownArea.X + arrowDownArea.Width / 2, arrowDownArea.Y + arrowDownArea.Height / 2 + 3, arrowDownArea.X + arrowDownArea.Width / 2 + 4, arrowDownArea.Y + arrowDownArea.Height / 2 - 2);
                }
            }
        }

        private void DrawScroll(ref Graphics g)
        {
            if (g == null)
                return;
            // The thumb is painted only while scrollVisible is set and it has a positive size.
            if (!scrollVisible)
                return;
            if (scrollRectangle.IsEmpty | scrollRectangle.Width <= 0 | scrollRectangle.Height <= 0)
                return;

            using (SolidBrush brush2 = new SolidBrush(ForeColor))
            {
                g.FillRectangle(brush2, scrollRectangle);
            }
        }

        private void DrawItems(ref Graphics g)
        {
            if (g == null)
                return;
            if (_displayItems == null)
                return;

            using (StringFormat srtFormat = new StringFormat())
            {
                srtFormat.Alignment = StringAlignment.Near;
                srtFormat.LineAlignment = StringAlignment.Center;

                // The row count matches OnMouseMove. With Height 150, itemHeight 25, _maxItems 5
                // and both arrows, four items are drawn between the arrow rows, six rows in all.
                int index = (arrowUp & arrowDown) ? 2 : (arrowUp | arrowDown) ? 1 : 0;
                // Text starts one row down when the up arrow row is shown.
                int num = arrowUp ? itemHeight : 0;

                for (int i = _currentIndex; !(i > _maxItems + _currentIndex - index); i++)
                {
                    string txt = GetItemText(i);
                    // The selected row uses highlightColor; a disabled control draws every row,
                    // the selected one included, in a lighter ForeColor.
                    Color clr = Enabled
                        ? (i == _selectedIndex
                            ? highlightColor
                            : this.ForeColor)
                        : ControlPaint.Light(this.ForeColor);

                    using (SolidBrush brush = new SolidBrush(clr))
                    {
                        g.DrawString(txt, Font, brush, new Rectangle(
                            border,
                            num,
                            Width - border,
                            itemHeight),
                            srtFormat);
                    }

                    num += itemHeight;
                }
            }
        }

        /// <summary>
        /// Estimates text width from per-character weights instead of measuring with the font: 3
        /// for punctuation, separators and whitespace, 11 for uppercase letters, and 10 for
        /// anything else. "Ab c" scores 11 + 10 + 3 + 10 = 34. The widest score replaces Width only
        /// when it is larger.
        /// </summary>
        private void CalculateDisplayValuesWidth()
        {
            this.displayItemsWidth = this.Width;

            if (this._displayItems == null || !this._displayItems.Any<string>())
                return;

            int num1 = 0;
            foreach (string input in this._displayItems)
            {
                int num2 = 0;

                if (string.IsNullOrEmpty(input))
                {

                }
                else
                {
                    foreach (char ch in input)
                    {
                        if (char.IsPunctuation(ch) || char.IsSeparator(ch) || char.IsWhiteSpace(ch))
                            num2 += 3;
                        else if (char.IsLetter(ch))
                        {
                            if (char.IsUpper(ch))
                                num2 += 11;
                            else
                                num2 += 10;
                        }
                        else
                        {
                            num2 += 10;
                        }
                    }
                    if (num2 > num1)
                        num1 = num2;
                }
            }

            if (this.displayItemsWidth >= num1)
                return;
            this.displayItemsWidth = num1;
        }

        private void FillDisplayValues()
        {
            _displayItems = null;

            // With no list, the scroll state is reset and _displayItems stays null, so nothing is
            // drawn.
            if (_items == null)
            {
                _currentIndex = 0;
                arrowUp = false;
                arrowDown = false;
            }
            else
            {
                _displayItems = new List<string>();
                for (int i = 0; i < _items.Count; i++)
                    _displayItems.Add(GetDisplayText(_items[i]));

                CalculateDisplayValuesWidth();
            }
        }

        private string GetDisplayText(object item)
        {
            if (item == null)
                return string.Empty;

            if (string.IsNullOrEmpty(this._displayMember))
                return item.ToString();

            try
            {
                // Looks up a public property named by DisplayMember on each item's own type. A
                // missing property or a null value throws, and the catch falls back to ToString.
                PropertyInfo _info = item.GetType().GetProperty(_displayMember);
                return (_info.GetValue(item, null).ToString());
            }
            catch { return item.ToString(); }

        }
        #endregion
    }
}

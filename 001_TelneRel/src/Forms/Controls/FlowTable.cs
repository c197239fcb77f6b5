/*
 * Lays out child controls in a grid of Rows by Columns equal cells and shows only the window of
 * cells that starts at CurrentRows and CurrentColumns. Each control is stored in flowControls with
 * a grid position and sized to one cell. Draw places it by that position, minus the scroll offset,
 * or hides it if it falls outside the window. Rows, Columns, removal and resizing rebuild or
 * resize the grid, and ScrollVisible reports when the items overflow the visible area. Nearly
 * every entry point first checks InvokeRequired and re-runs itself on the control's thread through
 * Invoke.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Drawing;

namespace TelneRel.Forms.Controls
{
    public class FlowTable : DoubleBufferedPanel
    {
        #region " Properties "

        #region " Variables "

        /// <summary>
        /// One entry per laid-out control, in the order added. A cell's Position.X is its row and
        /// Position.Y its column, and the next automatic position comes from the last entry.
        /// </summary>
        private List<STRUCT_FLOW_CELL> flowControls = null;
        private int _spacing = 3;
        private int _rows = 4;
        private int _columns = 3;

        /// <summary>
        /// Size of one cell in pixels, set by ResizeFlow. Both hold 0 until the first ResizeFlow,
        /// which runs on resize or when Rows or Columns change.
        /// </summary>
        private int _maxHeight;
        private int _maxWidth;

        /// <summary>
        /// Scroll offset, in rows and columns, of the first visible cell. Draw subtracts it from
        /// each cell's position.
        /// </summary>
        private int _currentRow = 0;
        private int _currentCol = 0;

        private FlowDirection _flowDirection = FlowDirection.LeftToRight;

        #endregion

        [Category("FlowTable")]
        [Description("Gets or sets the table spacing cell.")]
        [DefaultValue(3)]
        public Int32 Spacing
        {
            get { return this._spacing;}
            // Takes effect only at the next ResizeFlow or Draw, since setting it triggers no
            // layout.
            set { _spacing = value; }
        }


        [Category("FlowTable")]
        [Description("Gets or sets the table rows.")]
        [DefaultValue(4)]
        public Int32 Rows
        {
            get { return this._rows; }
            set {
                // Values of zero or less are ignored, which keeps ResizeFlow and
                // CheckScrollVisible from dividing by zero. A valid value re-packs every child
                // into the new grid.
                if (value > 0) {
                    _rows = value;
                    RescaleTable();
                }
            }
        }

        [Category("FlowTable")]
        [Description("Gets or sets the table columns.")]
        [DefaultValue(3)]
        public Int32 Columns
        {
            get { return this._columns; }
            set
            {
                if (value > 0)
                {
                    _columns = value;
                    RescaleTable();
                }
            }
        }

        [Category("FlowTable")]
        [Description("Gets or sets the table current rows.")]
        [DefaultValue(0)]
        public Int32 CurrentRows
        {
            get { return this._currentRow; }
            set
            {
                // There is no upper bound, so an offset past the last row just hides every cell.
                // Draw repositions at once.
                if (value >= 0)
                {
                    _currentRow = value;
                    Draw();
                }
            }
        }

        [Category("FlowTable")]
        [Description("Gets or sets the table current columns.")]
        [DefaultValue(0)]
        public Int32 CurrentColumns
        {
            get { return this._currentCol; }
            set
            {
                if (value >= 0)
                {
                    _currentCol = value;
                    Draw();
                }
            }
        }

        [Category("FlowTable")]
        [Description("Gets or sets the flow thumbnail direction.")]
        [Browsable(false)]
        [DefaultValue(typeof(FlowDirection), "System.Windows.Forms.FlowDirection.LeftToRight")]
        public FlowDirection FlowDirection
        {
            get { return _flowDirection; }
            set { _flowDirection = value; }
        }

        #endregion

        #region " Delegates "

        public FlowTable()
        {
            BackColor = Color.Transparent;

            Init();
        }

        private delegate void AddCallback(Control c, bool bJustFlow);
        private delegate void AddPositionCallback(Control c, bool bJustFlow, int iRow, int iColumn);
        private delegate bool ContainsCallback(Control c);
        private delegate void RemoveCallback(Control c, bool bJustFlow);
        private delegate Control ResizeControlCallback(Control cToAdd, bool bCheckScroll);
        private delegate void ForceRefreshCallback();
        private delegate void ForceResizeCallback();
        private delegate void ClearCallback();
        private delegate void ClearFlowCallback();
        private delegate void RescaleTableCallback();
        private delegate void ResizeFlowTableCallback();

        #endregion

        #region " Structs "

        /// <summary>
        /// Pairs a control with its grid cell. It is a value type, so List.Remove finds an entry by
        /// comparing both fields.
        /// </summary>
        private struct STRUCT_FLOW_CELL
        {
            private Point _position;
            public Point Position {
                get { return _position; }
                set{ _position = value; }
            }

            private Control _control;
            public Control FlowControl {
                get { return _control; }
                set { _control = value; }
            }

            public STRUCT_FLOW_CELL(Control c, Int32 x, Int32 y)
            {
                _control = c;
                _position = new Point(x, y);
            }
        }

        #endregion

        #region " Public Methods "

        public Boolean Contains(Control c)
        {
            Boolean bContains = false;

            // Called from a worker thread, the check is re-run on the UI thread and its boxed
            // result is converted back.
            if (InvokeRequired)
            {
                ContainsCallback d = new ContainsCallback(Contains);
                bContains = Convert.ToBoolean( Invoke(d, new object[] { c }));
            }
            else
            {
                bContains = CheckControl(c);
            }

            return bContains;
        }

        public void Remove(Control c)
        {
            Remove(c, false);
        }

        public void Add(Control c)
        {
            Add(c, false);
        }

        public void Add(Control c, Int32 iRow, Int32 iColumn)
        {
            Add(c, false, iRow, iColumn);
        }

        /// <summary>
        /// Unhooks and removes every child, then drops the layout list and resets the scroll offset
        /// to 0,0.
        /// </summary>
        public void Clear()
        {
            if (InvokeRequired)
            {
                ClearCallback d = new ClearCallback(Clear);
                Invoke(d);
            }
            else
            {
                ClearFlow();
                Init();
                ForceRefresh();
            }
        }

        public void ForceRezise()
        {
            if (InvokeRequired)
            {
                ForceResizeCallback d = new ForceResizeCallback(ForceRezise);
                Invoke(d);
            }
            else
            {
                ResizeFlowTable();
            }
        }

        public void ForceRefresh()
        {
            if (InvokeRequired)
            {
                ForceRefreshCallback d = new ForceRefreshCallback(ForceRefresh);
                Invoke(d);
            }
            else
            {
                Draw();
            }
        }

        #endregion

        #region " Private Methods "

        /// <summary>
        /// Starts an empty layout list, so Add and CheckControl have a list to work on, and resets
        /// the scroll offset.
        /// </summary>
        private void Init()
        {
            flowControls = new List<STRUCT_FLOW_CELL>();
            _currentRow = 0;
            _currentCol = 0;
        }

        /// <summary>
        /// Child mouse events are forwarded to this table's own events. Disposed controls are
        /// skipped in both directions.
        /// </summary>
        private void AddHandler(Control c)
        {
            if (c != null && !c.IsDisposed)
            {
                c.MouseClick += new MouseEventHandler(Control_MouseClick);
                c.MouseDoubleClick += new MouseEventHandler(Control_MouseDoubleClick);
                c.MouseHover += new EventHandler(Control_MouseHover);
            }
        }

        private void RemoveHandler(Control c)
        {
            if (c != null && !c.IsDisposed)
            {
                c.MouseClick -= new MouseEventHandler(Control_MouseClick);
                c.MouseDoubleClick -= new MouseEventHandler(Control_MouseDoubleClick);
                c.MouseHover -= new EventHandler(Control_MouseHover);
            }
        }

        private void ClearFlow()
        {
            if (InvokeRequired)
            {
                Invoke(new ClearFlowCallback(ClearFlow));
            }
            else
            {
                if (Controls != null)
                {
                    // Handlers are unhooked before Controls.Clear so the table does not keep
                    // forwarding events from children it no longer shows.
                    foreach (Control c in Controls)
                    {
                        RemoveHandler(c);
                    }
                    Controls.Clear();
                }
            }
        }

        private Boolean CheckControl(Control c)
        {
            Boolean bContains = false;

            if (c == null)
                return bContains;

            if (flowControls == null)
                return bContains;

            foreach (STRUCT_FLOW_CELL c2 in flowControls)
            {
                // Null or disposed entries are skipped, so a disposed control reports false even
                // while its cell is still listed.
                if (c2.FlowControl == null || c2.FlowControl.IsDisposed)
                    continue;

                if (c2.FlowControl != c)
                    continue;

                bContains = true;
                break;
            }

            return bContains;
        }

        private void Remove(Control c, Boolean bJustFlow)
        {
            if (InvokeRequired)
            {
                Invoke(new RemoveCallback(Remove), new object[] { c, bJustFlow });
            }
            else
            {
                if (c == null)
                    return;

                if (flowControls == null)
                    return;

                // A default struct has a null FlowControl, so if no live entry matches, nothing is
                // removed from the list below.
                STRUCT_FLOW_CELL s = new STRUCT_FLOW_CELL();

                foreach (STRUCT_FLOW_CELL c2 in flowControls)
                {
                    if (c2.FlowControl == null || c2.FlowControl.IsDisposed)
                        continue;

                    if (c2.FlowControl != c)
                        continue;

                    s = c2;
                    break;
                }

                if (s.FlowControl != null)
                    flowControls.Remove(s);

                // bJustFlow true only drops the layout cell. The child stays in Controls and keeps
                // its handlers, and the public overload always passes false.
                if (!bJustFlow)
                {
                    RemoveHandler(c);
                    Controls.Remove(c);
                }

                // RescaleTable re-packs the remaining children in Controls order, closing the gap.
                // The resize then re-sizes them and raises ScrollVisible, and the refresh redraws
                // them.
                RescaleTable();

                ForceRezise();
                ForceRefresh();
            }
        }

        private void Add(Control c, Boolean bJustFlow)
        {
            if (InvokeRequired)
            {
                Invoke(new AddCallback(Add), new object[] { c, bJustFlow });
            }
            else
            {
                if (c == null)
                    return;

                if (flowControls == null)
                    return;

                Int32 X = 0;
                Int32 Y = 0;
                Int32 iCount = flowControls.Count;

                // The first control goes to cell 0,0. Later ones take the cell after the last
                // entry, not after the highest position used.
                if (iCount > 0)
                {
                    X = flowControls[iCount - 1].Position.X;
                    Y = flowControls[iCount - 1].Position.Y;

                    // Across-first order fills a row's columns and wraps to the next row. With 3
                    // columns, a last cell at row 0, column 2 gives row 1, column 0.
                    if (_flowDirection == FlowDirection.LeftToRight | _flowDirection == FlowDirection.RightToLeft)
                    {
                        Y++;

                        if (Y >= _columns)
                        {
                            Y = 0;
                            X++;
                        }
                    }
                    else 
                    {
                        // TopDown and BottomUp fill a column's rows first. With 4 rows, row 3,
                        // column 0 wraps to row 0, column 1.
                        X++;

                        if (X >= _rows)
                        {
                            X = 0;
                            Y++;
                        }
                    }
                }

                Add(c, bJustFlow, X, Y);
            }
        }

        private void Add(Control c, Boolean bJustFlow, Int32 iRow, Int32 iColumn)
        {
            if (InvokeRequired)
            {
                Invoke( new AddPositionCallback(Add), new object[] { c, bJustFlow, iRow, iColumn });
            }
            else
            {
                if (c == null)
                    return;

                if (flowControls == null)
                    return;
                
                // Overflow is checked after this cell is stored, so the count it reports includes
                // the control being added.
                Control cResize = ResizeControl(c, false);

                if (cResize == null)
                    return;
                    
                if (!bJustFlow)
                {
                    Controls.Add(cResize);
                    AddHandler(cResize);
                }
                    
                // Hidden until Draw decides whether its cell lies in the visible window. The later
                // ForceRefresh shows it when it does.
                cResize.Visible = false;

                flowControls.Add( new STRUCT_FLOW_CELL(cResize, iRow, iColumn)) ;

                // Only a real add raises ScrollVisible here. Re-adds from RescaleTable skip it,
                // and so does the redraw below, because RescaleTable draws once at the end.
                if (!bJustFlow)
                    CheckScrollVisible();

                cResize = null;

                if (!bJustFlow)
                    ForceRefresh();
            }
        }

        #endregion

        #region " Event Methods "

        [Category("Behavior")]
        [Description("Event fires when the scroll has been visible.")]
        public event ScrollVisibleEventHandler ScrollVisible;
        /// <summary>
        /// Raised with whether the content exceeds the visible grid and the number of lines the
        /// items fill, counting a partial line.
        /// </summary>
        public delegate void ScrollVisibleEventHandler(Boolean bVisible, Int32 iCount);

        [Category("Behavior")]
        [Description("Event fires when the double click mouse get control object.")]
        public event OnMouseDoubleClickEventHandler MouseDoubleClick;
        public delegate void OnMouseDoubleClickEventHandler(Object sender, MouseEventArgs e);


        [Category("Behavior")]
        [Description("Event fires when the click mouse get control object.")]
        public event OnMouseClickEventHandler MouseClick;
        public delegate void OnMouseClickEventHandler(Object sender, MouseEventArgs e);


        [Category("Behavior")]
        [Description("Event fires when the over mouse get control object.")]
        public event OnMouseHoverEventHandler MouseHover;
        public delegate void OnMouseHoverEventHandler(Object sender, System.EventArgs e);
        
        private void Control_MouseHover(Object sender, EventArgs e)
        {
            if (MouseHover != null)  MouseHover(sender, e);
        }

        private void Control_MouseClick(Object sender, MouseEventArgs e)
        {
            if (MouseClick != null) MouseClick(sender, e);
        }

        private void Control_MouseDoubleClick(Object sender, MouseEventArgs e)
        {
            if(MouseDoubleClick != null) MouseDoubleClick(sender, e);
        }
        #endregion

        #region " Auxiliar Methods "

        private void ResizeFlow()
        {
            if (flowControls == null)
                return;

            if(_columns <= 0 || _rows <= 0)
                return;

            // Removes one spacing per cell and a 3-pixel margin, then divides evenly with integer
            // division. Width 300, spacing 3, 3 columns: (300 - 9 - 3) / 3 = 96. Height 400, 4
            // rows: 385 / 4 = 96.
            _maxWidth = (this.Width - _spacing * _columns - 3) / _columns;
            _maxHeight = (this.Height - _spacing * _rows - 3) / _rows;
        }

        private void ResizeAllControls()
        {
            if (Controls == null || Controls.Count <= 0)
                return;

            // ResizeControl is called with bCheckScroll true, so ScrollVisible fires once per
            // child.
            foreach (Control c in Controls)
            {
                if (c == null)
                    continue;

                Control cResize = ResizeControl(c, true);

                if (cResize == null)
                    continue;

                // Re-applies the size ResizeControl already set, along with the current location.
                // Draw then moves each child to its cell.
                c.SetBounds(cResize.Location.X, cResize.Location.Y, cResize.Width, cResize.Height);
            }

            Draw();
        }

        private void CheckScrollVisible()
        {
            if (flowControls == null || flowControls.Count <= 0)
                return;

            if (_columns <= 0 || _rows <= 0)
                return;

            Int32 iPaginas = 0;
            Boolean bVisible = false;

            if (_flowDirection == FlowDirection.LeftToRight | _flowDirection == FlowDirection.RightToLeft)
            {
                Double dColums = (Double)_columns;
                // The page count is items divided by cells per line, rounded up. Example: 7 items
                // over 3 columns gives 2.33, reported as 3, counting the partial third line.
                Double dResult = (Double)flowControls.Count / dColums;
                iPaginas = Convert.ToInt32(Math.Ceiling(dResult));

                // Compares the items' height, in cell heights, with the panel height less 6 pixels
                // and one spacing per row. Height 400, 4 rows, spacing 3 gives 364. 7 items over 3
                // columns: 2.33 × 96 = 224, not visible. 13 items: 4.33 × 96 = 416, visible.
                bVisible = (this.Height - 6 * _rows - _spacing * _rows) <= (dResult * _maxHeight);

            }else
            {
                Double dRows = (Double)_rows;
                Double dResult = (Double)flowControls.Count / dRows;
                iPaginas = Convert.ToInt32(Math.Ceiling(dResult));

                // Same test across the width, for column-first flows. The count of columns filled
                // is the number of items divided by rows.
                bVisible = (this.Width - 6 * _columns - _spacing * _columns) <= (dResult * _maxWidth);
            }
            
            if (ScrollVisible != null)
                ScrollVisible(bVisible, iPaginas);
        }

        /// <summary>
        /// Returns the same instance it was given, resized in place. The control's own Width and
        /// Height are read but overwritten by the cell size.
        /// </summary>
        private Control ResizeControl(Control cToAdd, Boolean bCheckScroll)
        {
            if (InvokeRequired)
            {
                return Invoke(new ResizeControlCallback(ResizeControl), new object[] { cToAdd, bCheckScroll }) as Control;
            }
            else
            {
                Control cResize = cToAdd;

                // Without a layout list the control is returned at its original size.
                if (flowControls == null)
                    return cResize;

                Int32 iHeight = cToAdd.Height;
                Int32 iWidth = cToAdd.Width;

                iHeight = _maxHeight;

                iWidth = _maxWidth;

                cResize.Size = new Size(iWidth, iHeight);

                if (bCheckScroll)
                    CheckScrollVisible();

                return cResize;
            }
        }

        /// <summary>
        /// Rebuilds the layout from Controls with the new cell size. Every child gets a fresh
        /// sequential position, so positions given through Add(c, row, col) are replaced.
        /// </summary>
        private void RescaleTable()
        {
            if (InvokeRequired)
            {
                Invoke(new RescaleTableCallback(RescaleTable));
            }
            else
            {
                // Cell size is recomputed before re-adding, so each child is resized to the new
                // grid.
                ResizeFlow();

                // With no children the old list is kept as it is and nothing is drawn.
                if (Controls == null || Controls.Count <= 0)
                    return;

                flowControls = new List<STRUCT_FLOW_CELL>();

                for (Int32 i = 0; i < Controls.Count; i++)
                {
                    Control c = Controls[i];

                    if (c == null)
                        continue;

                    // bJustFlow true re-creates only the layout entry. The child is already in
                    // Controls and already has its handlers.
                    Add(c, true);
                }

                Draw();
            }
        }

        private void ResizeFlowTable()
        {
            if (InvokeRequired)
            {
                Invoke(new ResizeFlowTableCallback(ResizeFlowTable));
            }
            else
            {
                // Cell size must be updated before the children are resized, or they would keep
                // the old dimensions.
                ResizeFlow();
                ResizeAllControls();
            }
        }

        private void Draw()
        {
            if (flowControls == null)
                return;

            if (flowControls.Count <= 0)
                return;

            for (Int32 i = 0; i < flowControls.Count; i++)
            {
                STRUCT_FLOW_CELL s = flowControls[i];

                if (s.FlowControl == null)
                    continue;

                // A cell is hidden when its row is before _currentRow or after _rows +
                // _currentRow. Columns are tested the same way below.
                if (s.Position.X < _currentRow || s.Position.X > (_rows + _currentRow))
                {
                    s.FlowControl.Visible = false;
                    continue;
                }

                if (s.Position.Y < _currentCol || s.Position.Y > (_columns + _currentCol))
                {
                    s.FlowControl.Visible = false;
                    continue;
                }

                Int32 X = (int)(s.Position.X - _currentRow);
                Int32 Y = (int)(s.Position.Y - _currentCol);
                
                // Each cell is one cell size plus one spacing from the previous one, with a
                // leading spacing. Width 96, spacing 3, column offset 2: 96×2 + 3 + 3×2 = 201.
                s.FlowControl.Location = new Point(_maxWidth * Y + _spacing + _spacing *  Y, _maxHeight * X + _spacing + _spacing * X);
                s.FlowControl.Visible = true;
            }
        }

        /// <summary>
        /// This overload is not an override. It runs only where attached as an event handler.
        /// </summary>
        protected void OnResize(Object sender, EventArgs e)
        {
            base.OnResize(e);

            ResizeFlowTable();
        }

        /// <summary>
        /// Every size change recomputes the cell size, re-sizes all children, raises ScrollVisible
        /// and redraws.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            ResizeFlowTable();
        }

        /// <summary>
        /// Not an override of OnPaint. It lays out the children only where attached as a Paint
        /// handler.
        /// </summary>
        protected void OnPaint(Object sender, PaintEventArgs e)
        {
            base.OnPaint(e);

            Draw();
        }

        #endregion

    }
}

namespace TelneRel.Controls
{
  using System;
  using System.Windows.Forms;
  using System.ComponentModel;
  using System.Drawing;
  using System.Drawing.Drawing2D;
  using ComponentFactory.Krypton.Toolkit;

  using TelneRel.API.Functions;

	/// <summary>
	/// A krypton list box, inheriting from krypton list box that does drag-and-drop.
	/// Note that the MultiColumn and ColumnWidth properties that are inherited
	/// from ListBox are overriden so that they now work correctly with the drag-and-drop
	/// code.
	/// </summary>
	public class DragAndDropListBox : KryptonListBox, IDragDropSource
	{
    #region Private field
    /// <summary>
    /// drag ad drop fields
    /// </summary>
    private Rectangle _dragOriginBox = Rectangle.Empty;
    /// <summary>
    /// Indices selected before the last click, so a mouse down on an already selected item in
    /// MultiExtended mode can restore the group the click would otherwise collapse to one item.
    /// </summary>
    private int[] _selectionSave = new int[0];
    /// <summary>
    /// Set while RestoreSelection re-selects items, so the SelectedIndexChanged events it raises do
    /// not overwrite the saved selection.
    /// </summary>
    private bool _restoringSelection = false;
    private Timer tmrAnimation;
    private int scrollDirection;
    /// <summary>
    /// Sentinel for _index meaning no drop marker is drawn; ListBox_DrawItem skips any negative
    /// value.
    /// </summary>
    private const int NoVisualCue = -1;
    private Color _dragDropLineColor = Color.Black;
    /// <summary>
    /// Insertion index where the drop marker is drawn, from 0 to Items.Count, or NoVisualCue when
    /// no drag is over the list.
    /// </summary>
    private int _index = NoVisualCue;
    #endregion
    #region Constructor
    public DragAndDropListBox()
    {
      this.AllowDrop = true;
      DragAndDropArrowLength = 10;
      InitTimer();
      // The handlers hook the inner list, not this wrapper, because mouse and draw events are
      // raised by the hosted list; Dispose unhooks the same five.
      this.ListBox.MouseUp += new MouseEventHandler(ListBox_MouseUp);
      this.ListBox.MouseDown += new MouseEventHandler(ListBox_MouseDown);
      this.ListBox.MouseMove += new MouseEventHandler(ListBox_MouseMove);
      this.ListBox.SelectedIndexChanged += new System.EventHandler(ListBox_SelectedIndexChanged);
      this.ListBox.DrawItem += new System.Windows.Forms.DrawItemEventHandler(ListBox_DrawItem);
    }
    #endregion
    #region Additional Properties
    /// <summary>
    /// Occurs after the control has handled a drop.
    /// </summary>
    public event DragEventHandler DragDropped;

    /// <summary>
    /// drag ad drop properties
    /// </summary>
    /// <summary>
    /// Gets or sets the the drag-and-drop line color
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(0)]
    [Description("Specifies the the drag-and-drop line color.")]
    public Color DragAndDropLineColor
    {
      get { return _dragDropLineColor; }
      set { _dragDropLineColor = value; }
    }
    /// <summary>
    /// Gets or sets the the drag-and-drop arrow length
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(10)]
    [Description("Specifies the the drag-and-drop arrow length.")]
    public int DragAndDropArrowLength { get; set; }

    /// <summary>
    /// Gets a value indicating whether the drag-and-drop is active
    /// </summary>
    private bool _isDragging = false;
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(false)]
    [Description("Indicates whether the drag-and-drop is active.")]
    public bool IsDragging
    {
      get { return _isDragging; }
      set { this._isDragging = value; }
    }

    private string _dragDropGroup = "";
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue("")]
    [Description("Drag-and-drop group to which the control belongs. Drag-and-drop is restricted to happen between controls having the same DragDropGroup.")]
    public string DragDropGroup
    {
      get { return _dragDropGroup; }
      set { _dragDropGroup = value; }
    }

    private bool _isDragDropCopySource = true;
    /// <summary>
    /// Gets or sets a value indicating whether the user can copy items from this control by draging them to another control.
    /// <returns>bool</returns>
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(true)]
    [Description("Indicates whether the user can copy items from this control by draging them to another control.")]
    public bool IsDragDropCopySource
    {
      get { return _isDragDropCopySource; }
      set { _isDragDropCopySource = value; }
    }

    private bool _isDragDropMoveSource = true;
    /// <summary>
    /// Gets or sets a value indicating whether the user can remove items from this control by draging them to another control.
    /// <returns>bool</returns>
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(true)]
    [Description("Indicates whether the user can remove items from this control by draging them to another control.")]
    public bool IsDragDropMoveSource
    {
      get { return _isDragDropMoveSource; }
      set { _isDragDropMoveSource = value; }
    }

    private int _indexDiff = 0;
    /// <summary>
    /// Gets or sets a value indicating the drag-and-drop index difference between start position to end position.
    /// <returns>int</returns>
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(0)]
    [Description("Drag-and-drop index difference between start position to end position.")]
    public int IndexDiff
    {
      get { return _indexDiff; }
      set { _indexDiff = value; }
    }

    /// <summary>
    /// Gets the items that have been selected.
    /// </summary>
    /// <returns> null if there are no items selected</returns>
    public object[] GetSelectedItems()
    {
      if (null == this.SelectedItems)
        return null;
      object[] selectedItems = new object[this.SelectedItems.Count];
      this.SelectedItems.CopyTo(selectedItems, 0);
      return selectedItems;
    }

    /// <summary>
    /// Removes all selected items.
    /// </summary>
    public void RemoveSelectedItems(ref int itemIndexToAjust)
    {
      if (null == this.SelectedIndices)
        return;

      for (int i = this.SelectedIndices.Count - 1; i >= 0; i--)
      {
        int index = -1;
        try
        {
          index = this.SelectedIndices[i];
        }
        catch
        {
          index = -1;
        }

        if (index < 0)
          continue;

        try
        {
          this.Items.RemoveAt(index);
        }
        catch
        {
          continue;
        }
        
        if (index < itemIndexToAjust)
        {
          itemIndexToAjust--;
        }
      }
    }

    /// <summary>
    /// Raises the <see cref="E:DroppedEventArgs" /> event.
    /// </summary>
    /// <param name="e">The <see cref="DroppedEventArgs"/> instance containing the event data.</param>
    public virtual void OnDropped(DroppedEventArgs e)
    {
      EventHandler<DroppedEventArgs> handler = this.Dropped;
      if (handler != null)
      {
        handler(this, e);
      }
    }

    private bool _allowReorder = true;
    /// <summary>
    /// Gets or sets a value indicating whether the user can redorder the list by dragging items.
    /// <returns>bool</returns>
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(true)]
    [Description("Indicates whether the user can redorder the list by dragging items.")]
    public bool AllowReorder
    {
      get { return _allowReorder; }
      set
      {
        _allowReorder = value;
        // Dropping stays enabled while either reordering or receiving from other lists is allowed;
        // turning both off disables drop and, through the MouseMove check, drag start as well.
        this.AllowDrop = this._isDragDropTarget || this._allowReorder;
      }
    }
    private bool _isDragDropTarget = true;
    /// <summary>
    /// Gets or sets a value indicating whether the user can drop items from another control.
    /// <returns>bool</returns>
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(true)]
    [Description("Indicates whether the user can drop items from another control.")]
    public bool IsDragDropTarget
    {
      get { return _isDragDropTarget; }
      set
      {
        _isDragDropTarget = value;
        // Same rule as AllowReorder, so the two setters keep AllowDrop consistent whichever is set
        // last.
        this.AllowDrop = this._isDragDropTarget || this._allowReorder;
      }
    }

    /// <summary>
    /// Occurs when a drag-and-drop operation is completed.
    /// </summary>
    [Category("Drag Drop")]
    [Description("Occurs when a extended DragDropListBox drag-and-drop operation is completed.")]
    public event EventHandler<DroppedEventArgs> Dropped;

    private bool _stopDragDrop = false;
    /// <summary>
    /// Gets or sets a value indicating whether the user can stop drag and drop action.
    /// <returns>bool</returns>
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(false)]
    [Description("Indicates whether the user can stop drag and drop action.")]
    public bool StopDragDrop
    {
      get { return _stopDragDrop; }
      set { _stopDragDrop = value; }
    }

    private object _firstItem = null;
    /// <summary>
    /// Gets or sets a value indicating a special object for the first item.
    /// The first item is moved but does not drag and drop action.
    /// <returns>bool</returns>
    /// </summary>
    [Category("Behavior (drag-and-drop)")]
    [DefaultValue(false)]
    [Description("Indicates a special object for the first item (exclude the drag and drop action).")]
    public object FirstItem
    {
      get { return _firstItem; }
      set { _firstItem = value; }
    }

    private bool _selectOnMouseRightClick = false;
    /// <summary>
    /// Gets or sets a value indicating whether the selection changes also with mouse right click.
    /// <returns>bool</returns>
    /// </summary>
    [Category("Behavior (mouse)")]
    [DefaultValue(false)]
    [Description("Indicates whether the selection changes also with mouse right click.")]
    public bool SelectOnMouseRightClick
    {
      get { return _selectOnMouseRightClick; }
      set { _selectOnMouseRightClick = value; }
    }
    #endregion
    #region Overrides
    /// <summary>
    /// drag and drop overrides
    /// </summary>
    #region OnDragDrop
    protected override void OnDragDrop(DragEventArgs drgevent)
    {
      base.OnDragDrop(drgevent);
      // A drop with no allowed effect is abandoned and the marker cleared.
      if (drgevent.Effect == DragDropEffects.None)
      {
        this._isDragging = false;
        _index = -1;
        this.Invalidate();
        return;
      }          

      // The marker is cleared and auto-scroll stopped before items move, so no stale line or
      // scroll remains after the drop.
      this.ClearItems();
      if (this.tmrAnimation != null)
        tmrAnimation.Enabled = false;

      IDragDropSource source
          = drgevent.Data.GetData("IDragDropSource") as IDragDropSource;

      // The source is read from the drag data under the same "IDragDropSource" key used in
      // ListBox_MouseMove.
      object[] draggedItems = source.GetSelectedItems();
      bool savedSorted = this.Sorted;
      // Sorting is suspended so inserted items stay at the drop index; it is restored after the
      // new selection is set.
      this.Sorted = false;

      int itemIndexToAjust = DropIndex(drgevent.Y);
      int itemIndex = itemIndexToAjust;
      // IndexDiff is how far the first selected item moved; e.g. dropping at 5 with index 2
      // selected gives 3.
      if (this.SelectedIndices != null && this.SelectedIndices.Count > 0)
        _indexDiff = itemIndex - this.SelectedIndices[0];

      // An index at or past the end, as DropIndex returns below the last item, appends instead of
      // inserting.
      if (itemIndexToAjust >= this.Items.Count)
      {
        foreach (object item in draggedItems)
        {
          if (item == null) 
            continue;
          this.Items.Add(item);
        }
      }
      else
      {
        foreach (object item in draggedItems)
        {
          if (item == null)
            continue;
          // The post-increment keeps several dragged items together in their original order after
          // the drop point.
          this.Items.Insert(itemIndexToAjust++, item);
        }
      }

      DropOperation operation;
      if (drgevent.Effect == DragDropEffects.Move)
      {
        // The drop index is passed by reference so removing source items above it shifts it down;
        // for a reorder that adjusted value is where the moved items now sit.
        int itemIndexToAjust2 = itemIndex;
        source.RemoveSelectedItems(ref itemIndexToAjust2);
        // Within the same list a move is a reorder; from another list the source loses the items.
        if (source == (IDragDropSource)this)
        {
          itemIndex = itemIndexToAjust2;
          operation = DropOperation.Reorder;
        }
        else 
        {
          operation = DropOperation.MoveToHere;
        }
      }
      else
      {
        operation = DropOperation.CopyToHere;
      }
      this.ClearSelected();
      if (this.SelectionMode == System.Windows.Forms.SelectionMode.One)
      {
        this.SelectedIndex = itemIndex;
      }
      else if (this.SelectionMode != System.Windows.Forms.SelectionMode.None)
      {
        // Selects the range the dropped items now occupy; out-of-range indices are skipped, and
        // SetSelected errors are ignored.
        for (int i = itemIndex; i < itemIndex + draggedItems.Length; i++)
        {
          if (i < 0 | i >= this.Items.Count)
            continue;
          try
          {
            this.SetSelected(i, true);
          }
          catch
          {
          }
        }
      }
      this.Sorted = savedSorted;

      DroppedEventArgs args = new DroppedEventArgs
      {
        Operation = operation,
        Source = source,
        Target = this,
        DroppedItems = draggedItems
      };
      this.OnDropped(args);
      // For moves and copies between lists the source also gets a matching FromHere event; a
      // reorder raises one event only, since source and target are the same.
      if (operation != DropOperation.Reorder)
      {
        args = new DroppedEventArgs
        {
          Operation = (operation == DropOperation.MoveToHere) ?
                        DropOperation.MoveFromHere : DropOperation.CopyFromHere,
          Source = source,
          Target = this,
          DroppedItems = draggedItems
        };
        source.OnDropped(args);
      }
      this._isDragging = false;
      if (this.DragDropped != null) this.DragDropped(this, drgevent);
    }
    #endregion
    #region OnDragOver
    protected override void OnDragOver(DragEventArgs drgevent)
    {
      base.OnDragOver(drgevent);
      drgevent.Effect = GetDragDropEffect(drgevent);

      if (drgevent.Effect == DragDropEffects.None)
      {
        _isDragging = false;
        return;
      }

      Point pt = this.PointToClient(new Point(drgevent.X, drgevent.Y));

      // Within 10 pixels of the top or bottom edge the timer scrolls the list one line every tick,
      // so items out of view can be reached.
      if (pt.Y <= 10)
      {
        scrollDirection = 0;  // SB_LINEUP
        tmrAnimation.Enabled = true;
      }
      else
        if (pt.Y >= this.ClientSize.Height - 10)
        {
          scrollDirection = 1;  // SB_LINEDOWN
          tmrAnimation.Enabled = true;
        }
        else
        {
          tmrAnimation.Enabled = false;
        }

      int newIndex = DropIndex(drgevent.Y);
      // Repaints only when the drop index changes, to avoid flicker while the mouse moves inside
      // one item.
      if (newIndex != _index)
      {
        _index = newIndex;
        this.ListBox.Invalidate();
      }
    }
    #endregion
    #region OnDragEnter
    protected override void OnDragEnter(DragEventArgs drgevent)
    {
      base.OnDragEnter(drgevent);
      drgevent.Effect = GetDragDropEffect(drgevent);
    }
    #endregion
    #region OnDragLeave
    protected override void OnDragLeave(EventArgs e)
    {
      base.OnDragLeave(e);
      _isDragging = false;

      this.ClearItems();
      if (this.tmrAnimation != null)
        tmrAnimation.Enabled = false;
      this.ListBox.Invalidate();
    }
    #endregion
    #region Dispose
    /// <summary>
    /// The handlers and timer are released on every call, whether or not disposing is true.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (this.ListBox != null)
      {
        this.ListBox.MouseUp -= new MouseEventHandler(ListBox_MouseUp);
        this.ListBox.MouseDown -= new MouseEventHandler(ListBox_MouseDown);
        this.ListBox.MouseMove -= new MouseEventHandler(ListBox_MouseMove);
        this.ListBox.SelectedIndexChanged -= new System.EventHandler(ListBox_SelectedIndexChanged);
        this.ListBox.DrawItem -= new System.Windows.Forms.DrawItemEventHandler(ListBox_DrawItem);
      }

      DeInitTimer();

      base.Dispose(disposing);
    }
    #endregion
    #endregion
    #region Private methods
    /// <summary>
    /// drag ad drop methods
    /// </summary>
    /// <summary>
    /// Events of the downs list control
    /// </summary>
    #region ListBox_Events
    //mouse down event
    private void ListBox_MouseDown(object sender, MouseEventArgs e)
    {
      base.OnMouseDown(e);
      if (tmrAnimation != null)
        tmrAnimation.Enabled = false;

      //Check empty list
      if (this.Items.Count == 0)
        return;
            
      int clickedIndex = this.IndexFromPoint(e.Location);

      // Large return values from IndexFromPoint, such as the 0xffff that DropIndex also checks,
      // are treated as no item and ignore the click.
      if (clickedIndex >= System.Int16.MaxValue)
        return;

      // With right-click selection on, a right click selects the item as a left click would, but
      // in multi-select mode only when no modifier key is held and the item was not already
      // selected, so a right click on a selected group keeps it.
      if (_selectOnMouseRightClick && System.Windows.Forms.Control.MouseButtons == MouseButtons.Right)
      {
        bool savedSorted = Sorted;
        Sorted = false;
        if (SelectionMode == System.Windows.Forms.SelectionMode.One)
        {
          if (SelectedIndex != clickedIndex)
            ClearSelected();
          SelectedIndex = clickedIndex;
        }
        else if (SelectionMode != System.Windows.Forms.SelectionMode.None)
        {
          if (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.None)
          {
            if (Array.IndexOf(_selectionSave, clickedIndex) < 0)
            {
              ClearSelected();
              SetSelected(clickedIndex, true);
            }
          }
        }
        Sorted = savedSorted;
      }

			//Are we originating a drag event?
      bool inDragOperation
          = (
             (clickedIndex >= 0)
          && ((System.Windows.Forms.Control.MouseButtons == MouseButtons.Left)
             | (_selectOnMouseRightClick && (System.Windows.Forms.Control.MouseButtons == MouseButtons.Right)))
          && (_isDragDropCopySource || _isDragDropMoveSource || _allowReorder)
          && (GetSelected(clickedIndex)
              || (System.Windows.Forms.Control.ModifierKeys == System.Windows.Forms.Keys.Shift)));

			//Yup, start remembering stuff
      if (inDragOperation)
      {
        // The mouse down has already reduced a multi-selection to one item; this puts the saved
        // group back so the whole group can be dragged.
        RestoreSelection(clickedIndex);
          
        //Remember the point where the mouse down occurred. The DragSize indicates
        //the size that the mouse can move during a drag operation before a drag
        //event is started. Startic System.Drawing.Size class comes from System.Windows.Forms.SystemInformation class.
        System.Drawing.Size dragSize = SystemInformation.DragSize;
        // Box centered on the press point the size of the system drag threshold; the drag starts
        // only once the mouse leaves it.
        _dragOriginBox = new Rectangle(new Point(e.X - (dragSize.Width / 2 ),
                                                e.Y - (dragSize.Height / 2)), dragSize);
      }
    }

    //mouse up event
    private void ListBox_MouseUp(object sender, MouseEventArgs e)
    {
      base.OnMouseUp(e);
      _dragOriginBox = Rectangle.Empty;
    }

    //mouse move event
    private void ListBox_MouseMove(object sender, MouseEventArgs e)
    {
      base.OnMouseMove(e);
      if (!this.AllowDrop)
        return;

      if (this.SelectedItems != null && this.SelectedItems.Count == 0)
        return;
      // Empty means no drag was armed; after DoDragDrop returns the box is reset so one press
      // starts one drag.
      if (_dragOriginBox != Rectangle.Empty && !_dragOriginBox.Contains(e.X, e.Y))
      {
        _isDragging = true;
        // DoDragDrop blocks until the drop ends, so OnDragDrop on the target runs before the next
        // line.
        DoDragDrop(new DataObject("IDragDropSource", this),
                    DragDropEffects.All);
        _dragOriginBox = Rectangle.Empty;
      }
    }

    // Saves the multiple selection when the selected index changes.
    private void ListBox_SelectedIndexChanged(object sender, EventArgs e)
    {
      base.OnSelectedIndexChanged(e);
      SaveSelection();
    }

    // The DrawItem event occurs when
    // the process of repainting the list has begun.
    private void ListBox_DrawItem(object sender, DrawItemEventArgs e)
    {
      // If we shouldn't draw a separator, leave.
      if (_index < 0)
				return;

			// If the list doesn't have items, bottom point is top of control.
			// If nothing is selected, bottom point is bottom of last item.  If
			// something is selected, bottom is top of item.

      int iYVal = e.Bounds.Top;
      // For a sorted list the marker is always drawn at the top, since the item will not stay
      // where it is dropped.
      if (this.ListBox.Sorted)
      {
        iYVal = this.ListBox.ClientRectangle.Y;
      }
      else
      {
        Rectangle rc;
        if (this.ListBox.Items.Count == 0)
        {
          rc = this.ListBox.ClientRectangle;
        }
        else if (_index < this.ListBox.Items.Count)
        {
          rc = this.ListBox.GetItemRectangle(_index);
        }
        else
        {
          rc = this.ListBox.GetItemRectangle(this.ListBox.Items.Count - 1);
          // Past the end, the marker goes just below the last item.
          rc.Y += rc.Height;
        }
        // One pixel up so the line sits on the border between items, clamped to stay inside the
        // client area.
        rc.Y -= 1;
        if (rc.Y < this.ListBox.ClientRectangle.Y)
        {
          rc.Y = this.ListBox.ClientRectangle.Y;
        }
        iYVal = rc.Y;         
      }
      //Call the method to draw a separator at the specified location.
      DrawSeparator(e, iYVal);
    }
    #endregion
    #region drag and drop helpers
    // Clears the data members so that the caller changes.
    private void ClearItems()
    {
      // Skips the repaint when no marker is shown.
      if (_index == NoVisualCue)
        return;

      this.ListBox.Invalidate();
      _index = NoVisualCue;
    }
    
    // Draws a separator
    private void DrawSeparator(DrawItemEventArgs e, int iY)
    {
      if (e == null)
        return;
      Graphics graphics = e.Graphics;
      GraphicsState gDefault = graphics.Save();
      try
      {
        // We don't need system colors or to handle the system colors changing
        if (KryptonManager.CurrentGlobalPalette != null &&
            !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
        {
          graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
          graphics.SmoothingMode = SmoothingMode.AntiAlias;
        }
        
        //Draw a line to indicate where the dragged data will be placed.
        //Dock the line to the top of the drawing rectangle (e.ClipRectangle).  Use the
        //same value for both points to get a horizontal line.
        using (Pen p = new Pen(DragAndDropLineColor, 2.0F))
        {
          // The line spans the control width; two small triangles point to it from above and
          // below, each DragAndDropArrowLength tall and about 4/3 of it wide (10 gives half-width
          // 6).
          graphics.DrawLine(p, new Point(0, iY), new Point(this.Width, iY));
        }
        //Draw arrow above the line
        Point[] ptsL = { new Point(this.Width/2-DragAndDropArrowLength*2/3, iY - DragAndDropArrowLength), new Point(this.Width/2 + DragAndDropArrowLength*2/3, iY - DragAndDropArrowLength), new Point(this.Width/2, iY - 2) };
        using (SolidBrush b = new SolidBrush(DragAndDropLineColor))
        {
          graphics.FillPolygon(b, ptsL);

          //Draw arrow below the line
          Point[] ptsR = { new Point(this.Width/2-DragAndDropArrowLength*2/3, iY + DragAndDropArrowLength), new Point(this.Width/2 + DragAndDropArrowLength*2/3, iY + DragAndDropArrowLength), new Point(this.Width/2, iY + 2) };
          graphics.FillPolygon(b, ptsR);
        }
      }
      finally
      {
        if (graphics != null)
          graphics.Restore(gDefault);
      }
      graphics = null;
      gDefault = null;
    }

    // Load any selection saved by SaveSelection.
    private void RestoreSelection(int clickedItemIndex)
    {
      // Restores only in MultiExtended mode with no modifier keys, and only when the clicked item
      // was part of the saved selection.
      if ((SelectionMode == System.Windows.Forms.SelectionMode.MultiExtended
        && ((int)System.Windows.Forms.Control.ModifierKeys) == 0)
        && Array.IndexOf(_selectionSave, clickedItemIndex) >= 0)
      {
        // Restore multiple selection as long as mouse didn't select something else,
        // and no shift or control key active
        _restoringSelection = true;
        foreach (int i in _selectionSave)
        {
          SetSelected(i, true);
        }
        SetSelected(clickedItemIndex, true);
        _restoringSelection = false;
      }
    }

    /// <summary>
    /// Records the current multi-selection on every change except those caused by RestoreSelection
    /// itself.
    /// </summary>
    private void SaveSelection()
    {
      if (!_restoringSelection && 
          (SelectionMode == System.Windows.Forms.SelectionMode.MultiExtended)
        )
      {
        // Save multiple selection
        System.Windows.Forms.ListBox.SelectedIndexCollection selectedCollection = SelectedIndices;
        if (_selectionSave.Length != selectedCollection.Count)
        {
          _selectionSave = new int[selectedCollection.Count];
        }
        try
        {
          SelectedIndices.CopyTo(_selectionSave, 0);
        }
        catch
        {
        }
      }
    }

    /// <summary>
    /// Determine where to place the dragged data.
    /// </summary>
    /// <param name="yScreen">
    /// y value measured from top of screen.
    /// </param>
    /// <returns>
    /// Zero-based item index.
    /// Index to the dragged item is measured in items.
    /// Index to an empty part of the lisbox with items is Items.Count
    /// Index for an empty list is 0
    /// </returns>
    private int DropIndex(int yScreen)
    {
      // Get the y value in client coordinates.
      int yVal = this.PointToClient(new Point(0, yScreen)).Y;

      // Adjust anything above client. This handles the case where mouse moves
      // above the visible portion of the ListView.
      if (yVal < 0)
      {
        yVal = 0;
      }
      else
        // Adjust anything below the client. This handles the case where mouse moves
        // below visible portion of ListView.
        if (yVal > this.ClientRectangle.Bottom - 1)
        {
          yVal = this.ClientRectangle.Bottom - 1;
        }

      // Get the index to the item at yVal.
      int index = this.IndexFromPoint(0, yVal);
      // When FirstItem is set, index 0 is kept fixed and nothing can be dropped before it.
      if (index == 0 && _firstItem != null)
        index++;

      // If you found an item...
      if (index == -1 | index == 0xffff)
      {
        // Return Items.Count when the list doesn't have items or YVal
        // is below the last item.  This handles the case where the user is
        // dragging below the last added item.
        return this.Items.Count;
      }
      else
      {
        // Get the bounding rectangle where the mouse points to an item with
        // a valid index.
        Rectangle rc = this.GetItemRectangle(index);

        // If the item is in the lower part of the bounding rectangle,
        // increase the index so that the dragged item will be placed after.
        if (yVal > rc.Top + rc.Height / 2)
        {
          index++;
        }

        // Determine the index for the first fully visible item in the list box.
        int itemHeight = this.ListBox.ItemHeight;
        // Guards the division below against a zero item height.
        if (itemHeight == 0)
          itemHeight = 1;
        // One past the last fully visible item; e.g. TopIndex 3, height 100 and items of 16 give 3
        // + 6 = 9, and the drop index is capped there.
        int itemIndexAtTop = this.TopIndex
            + this.ClientRectangle.Height / itemHeight;

        // If that index is less than the index that you calculated, use that.
        // Otherwise you get a circular who-views-who that drives you crazy.
        if (index > itemIndexAtTop)
        {
          return itemIndexAtTop;
        }

        // Return the index at which dragged date will be placed.
        return index;

      }
    }

    //Determines which drag-and-drop effect to use to drop the data based on allowable effects,
    //keyboard state, and location of the data item.
    private DragDropEffects GetDragDropEffect(DragEventArgs drgevent)
    {
      DragDropEffects result = DragDropEffects.None;
      if (_stopDragDrop)
        return result;
      IDragDropSource source
          = drgevent.Data.GetData("IDragDropSource") as IDragDropSource;

      // Drags are accepted only from sources in the same DragDropGroup; data without the source
      // object yields None.
      if (source != null && this.DragDropGroup == source.DragDropGroup)
      {
        //4.1: called DragDrop from within the control itself
        if (source == this)
        {
          // Reordering within a sorted list is refused, as sorting would move the item back.
          if (this._allowReorder && !this.Sorted)
          {
            result = DragDropEffects.Move;
          }
        }
        //4.2: dragging from one control to another
        else if (this.IsDragDropTarget)
        {
          if ((source.IsDragDropCopySource) &&
            ((!source.IsDragDropMoveSource) || (drgevent.KeyState == 9 /* left mouse button + CTRL */)))
          {
            result = DragDropEffects.Copy;
          }
          else
            if (source.IsDragDropMoveSource)
            {
              result = DragDropEffects.Move;
            }
        }
      }
      return result;
    }
    
    // Instantiate the Timer.
    private void InitTimer()
    {
      if (tmrAnimation != null)
        return;
      tmrAnimation = new Timer();
      // Hook up the Tick event for the timer.
      tmrAnimation.Tick += new System.EventHandler(tmrAnimation_Tick);
      // Auto-scroll steps one line every 250 ms while the pointer is near an edge.
      tmrAnimation.Interval = 250;
    }

    // Dispose timer
    private void DeInitTimer()
    {
      if (tmrAnimation == null)
        return;
      tmrAnimation.Enabled = false;
      // Unhook the Tick event of the timer.
      tmrAnimation.Tick -= new System.EventHandler(tmrAnimation_Tick);
      tmrAnimation.Dispose();
      tmrAnimation = null;
    }

    // Timer tick event
    private void tmrAnimation_Tick(Object sender, EventArgs e)
    {
      if (this.ListBox == null)
        return;
      ScrollControl(this.ListBox.Handle, scrollDirection);
    }
    
    // InvokeRequired required compares the thread ID of the
    // calling thread to the thread ID of the creating thread for
    // cross thread calls
    private delegate void ScrollControlCallback(IntPtr hwnd, int intDirection);
    private void ScrollControl(IntPtr hwnd, int intDirection)
    {
      // InvokeRequired required compares the thread ID of the
      // calling thread to the thread ID of the creating thread for
      // cross thread calls
      if (this.InvokeRequired)
      {
        // Marshals the scroll onto the UI thread when called from another thread.
        this.Invoke(new ScrollControlCallback(ScrollControl), new object[] { hwnd, intDirection });
      }
      else
      {
        // Sends WM_VSCROLL with 0 for one line up or 1 for one line down, as set in OnDragOver.
        PInvoke.SendMessage(hwnd, 0x115 /* WM_VSCROLL */, intDirection, 0);
      }
    }
    #endregion
    #endregion
  }
}

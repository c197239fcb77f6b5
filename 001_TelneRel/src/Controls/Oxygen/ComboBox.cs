/*
 * A custom-painted drop-down selector: a UserControl draws a rounded frame, a chevron and the
 * current Text, and shows a ListBox inside a ToolStripDropDown as its popup. A mouse down toggles
 * IsDroppedDown, which opens or closes the popup. Clicking a list entry copies the list's index
 * into SelectedIndex, which updates Text and raises events, then closes the popup. ResizeControl
 * computes the rectangles that painting and hit testing use, so it runs on handle creation, resize
 * and Border or Thickness changes. Three small EventArgs classes carry old and new values for
 * other controls.
 */
namespace TelneRel.Controls.Oxygen
{
	#region Using Directives

	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Drawing;
	using System.Drawing.Drawing2D;
	using System.Drawing.Text;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;

	#endregion Using Directives

	#region Definitions

	/// <summary>
	/// Attributes register the designer, toolbox bitmap and default event and property; ParentColor
	/// is the colour outside the rounded frame and AlternativeColor is an alias of BackColor.
	/// </summary>
	[Serializable, Designer(typeof(ComboBoxDesigner)), ToolboxBitmap(typeof(System.Windows.Forms.ComboBox)),
	DefaultEvent("SelectedIndexChanged"), DefaultProperty("Name")]
	public class ComboBox : System.Windows.Forms.UserControl, IParentColor, IBackColor, IAlternativeColor
	{
		#region Private Members

		/// <summary>
		/// _listBox sits inside _controlHost, which is the only item of _popupControl; the
		/// constructor creates all three and Dispose sets them to null, so most members check
		/// _listBox for null first.
		/// </summary>
		ListBox _listBox;
		ToolStripControlHost _controlHost;
		ToolStripDropDown _popupControl;

		/// <summary>
		/// Whole client rectangle; DrawCombo traces the rounded frame along its edges.
		/// </summary>
		Rectangle toggleArea = Rectangle.Empty;

		/// <summary>
		/// Inset by border on the left and top, leaving 15 pixels at the right for the chevron.
		/// </summary>
		Rectangle textArea = Rectangle.Empty;

		/// <summary>
		/// Set when a mouse down opens the popup and cleared by a closing mouse down or the
		/// IsDroppedDown setter; PopupControl_Closed leaves it alone, so after an outside close the
		/// next mouse down only clears it.
		/// </summary>
		bool comboClicked = false;

		bool _isDroppedDown = false;

		/// <summary>
		/// Right-hand 15-pixel strip that OnMouseDown hit tests; it stays 1 by 1 until
		/// ResizeControl runs.
		/// </summary>
		Rectangle rectBtn = new Rectangle(0, 0, 1, 1);

		bool isMouseHover = false;

		/// <summary>
		/// border is both the outline pen width and the text inset; thickness is the diameter of
		/// the corner arcs.
		/// </summary>
		int border = 2;
		int thickness = 5;
		int _maxDropDownItems = 8;
		/// <summary>
		/// -1 means no selection; only the SelectedIndex setter changes this field.
		/// </summary>
		int _selectedIndex = -1;

		Color parentColor = Color.Black;

		ComboBoxStyle _dropDownStyle = ComboBoxStyle.DropDownList;

		#endregion Private Members

		#region Public Events

		[Category("Behavior"), Description("Occurs when dropped down changed.")]
		public event EventHandler DroppedDown;

		[Category("Behavior"), Description("Occurs when selected index changed.")]
		public event EventHandler SelectedIndexChanged;

		[Category("Behavior"), Description("Occurs when selected item changed.")]
		public event EventHandler SelectedItemChanged;

		[Category("Behavior"), Description("Occurs when data source changed.")]
		public event EventHandler DataSourceChanged;

		[Category("Behavior"), Description("Occurs when display member changed.")]
		public event EventHandler DisplayMemberChanged;

		#endregion Public Events

		#region Properties

		[Category("ComboBox"), Description("Gets or sets the combo border size value.")]
		public int Border
		{
			get { return border; }
			set
			{
				if (border == value) return;
				if (value < 0) return;
				// Rejects values above half the height or width; on the default 90 by 25 control
				// the largest accepted border is 12.
				if ((value > (this.Height / 2)) | (value > (this.Width / 2))) return;
				border = value;
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("ComboBox"), Description("Gets or sets the combo thickness value.")]
		public int Thickness
		{
			get { return thickness; }
			set
			{
				if (thickness == value) return;
				if (value < 0) return;
				thickness = value;
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("ComboBox"), Description("Gets or sets the combo text value."),
		EditorBrowsable(EditorBrowsableState.Always), Browsable(true),
		DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Bindable(true)]
		public override string Text
		{
			get { return base.Text; }
			set
			{
				// No repaint or TextChanged when the text is unchanged.
				if (base.Text == value) return;
				base.Text = value;
				this.Invalidate();
			}
		}

		[Category("ComboBox"), Description("Gets or sets whether the combo is dropped down."), Browsable(true)]
		public bool IsDroppedDown
		{
			get { return _isDroppedDown; }
			set
			{
				// Closing only acts when the control thinks it is open and the popup still reports
				// IsDropDown; clearing comboClicked lets the next mouse down open it again.
				if (_isDroppedDown && !value)
				{
					if (_popupControl.IsDropDown)
					{
						comboClicked = false;
						_popupControl.Close();
					}
				}

				// The field is written before the null check, so the flag changes even after the
				// list has been disposed.
				_isDroppedDown = value;

				if (_listBox == null) return;

				if (_isDroppedDown)
				{
					// The list receives the control size and MaxDropDownItems, then the host takes
					// the list's width because the host does not size itself.
					this._listBox.DropDown(this.Width, this.Height, _maxDropDownItems);
					this._controlHost.Control.Width = _listBox.Width;
					this._popupControl.Show(this, this.CalculateDropPosition(), ToolStripDropDownDirection.BelowRight);
				}

				this.Invalidate();

				// DroppedDown fires only on opening, never on closing.
				if (this._isDroppedDown) OnDroppedDown(this, EventArgs.Empty);
			}
		}

		[Category("ComboBox"), Description("Gets the combo items."), Browsable(false)]
		public IList Items
		{
			get
			{
				// Without a list this returns a new empty array, which is fixed-size, so items
				// cannot be added through it.
				if (_listBox == null)
					return new string[0];
				else
					return _listBox.Items;
			}
		}

		[Category("ComboBox"), Description("Gets or sets the maximum combo drop down items."), Browsable(true)]
		public int MaxDropDownItems
		{
			get { return _maxDropDownItems; }
			// Not validated; it is read only when the popup opens.
			set { _maxDropDownItems = value; }
		}

		[Category("ComboBox"), Description("Gets or sets the combo data source."), Browsable(true),
		AttributeProvider(typeof(IListSource)), DefaultValue(null), RefreshProperties(RefreshProperties.Repaint)]
		public object DataSource
		{
			get
			{
				if (_listBox == null)
					return null;
				else
					return _listBox.DataSource;
			}
			set
			{
				if (_listBox == null) return;
				_listBox.DataSource = value;
				// Binding selects the first entry; if the source has no items, the SelectedIndex
				// setter ignores this and the old index stays.
				this.SelectedIndex = 0;
				this.OnDataSourceChanged(this, EventArgs.Empty);
			}
		}

		[Category("ComboBox"), Description("Gets or sets the combo data source display member."), Browsable(true),
		DefaultValue(""), Editor("System.Windows.Forms.Design.DataMemberFieldEditor, System.Design",
		typeof(System.Drawing.Design.UITypeEditor)),
		TypeConverter("System.Windows.Forms.Design.DataMemberFieldConverter, System.Design")]
		public string DisplayMember
		{
			get
			{
				if (_listBox == null)
					return string.Empty;
				else
					return _listBox.DisplayMember;
			}
			set
			{
				if (_listBox == null) return;
				_listBox.DisplayMember = value;
				OnDisplayMemberChanged(this, EventArgs.Empty);
			}
		}

		[Category("ComboBox"), Description("Gets or sets the combo selected item index."), Browsable(false)]
		public int SelectedIndex
		{
			get
			{
				return _selectedIndex;
			}
			set
			{
				// Selection is ignored with no list or an empty list, and -1 is refused while a
				// data source is bound.
				if (_listBox == null) return;
				if (_listBox.Items == null) return;
				if (_listBox.Items.Count == 0) return;
				if (this.DataSource != null && value == -1) return;

				// Accepts -1 through Count - 1; with 3 items, 3 or -2 is ignored silently.
				if (value <= _listBox.Items.Count - 1 && !(value < -1))
				{
					_listBox.SelectedIndex = value;
					_selectedIndex = value;
					this.Text = _listBox.GetItemText(_listBox.SelectedIndex);
					// Raised on every accepted assignment, even when the index is unchanged.
					OnSelectedIndexChanged(this, EventArgs.Empty);
				}
			}
		}

		[Category("ComboBox"), Description("Gets or sets the combo drop down style."), Browsable(true)]
		public ComboBoxStyle DropDownStyle
		{
			get { return _dropDownStyle; }
			// Only DropDownList versus other styles matters: DropDownList opens on a click
			// anywhere, other styles only on the chevron strip.
			set { _dropDownStyle = value; this.Invalidate(true); }
		}

		[Category("ComboBox"), Description("Gets or sets the combo selected item."), Browsable(false)]
		public object SelectedItem
		{
			get
			{
				if (_listBox == null)
					return null;
				else
					return _listBox.SelectedItem;
			}
			set
			{
				if (_listBox == null) return;
				// The list resolves the item to an index, which goes back through SelectedIndex so
				// Text and events follow.
				_listBox.SelectedItem = value;
				this.SelectedIndex = _listBox.SelectedIndex;
			}
		}

		[Category("Design"), Description("Gets or sets the alternative color.")]
		public Color AlternativeColor
		{
			get { return this.BackColor; }
			set
			{
				if (this.BackColor == value) return;
				this.BackColor = value;
				this.Invalidate();
			}
		}

		[Category("Design"), Description("Gets or sets the parent button color.")]
		public Color ParentColor
		{
			get { return parentColor; }
			set
			{
				if (parentColor == value) return;
				parentColor = value;
				this.Invalidate();
			}
		}

		#endregion Properties

		#region Constructor

		public ComboBox()
			: base()
		{
			// Double buffering reduces flicker, since OnPaint redraws the whole surface on every
			// invalidate.
			this.DoubleBuffered = true;

			this.parentColor = Color.Black;

			this.BackColor = Color.Black;
			this.ForeColor = Color.Black;
			this.Size = new Size(90, 25);
			this.toggleArea = Rectangle.Empty;
			this.textArea = Rectangle.Empty;
			this.border = 2;
			this.thickness = 5;

			this._listBox = new ListBox();
			this._controlHost = new ToolStripControlHost(_listBox);
			this._controlHost.Padding = new Padding(0);
			this._controlHost.Margin = new Padding(0);
			// The host does not size itself, so IsDroppedDown sets its width; the popup is
			// AutoSize and grows to fit the host.
			this._controlHost.AutoSize = false;
			this._popupControl = new ToolStripDropDown();
			this._popupControl.Padding = new Padding(0);
			this._popupControl.Margin = new Padding(0);
			this._popupControl.AutoSize = true;
			this._popupControl.DropShadowEnabled = false;
			this._popupControl.Items.Add(_controlHost);

			this._listBox.Dock = DockStyle.Fill;
			this._listBox.MouseClick += new MouseEventHandler(ListBox_MouseClick);
			this._listBox.DisplayMemberChanged += new EventHandler(ListBox_DisplayMemberChanged);
			this._listBox.DataSourceChanged += new EventHandler(ListBox_DataSourceChanged);

			// Keeps _isDroppedDown in step when the popup closes by itself, such as on an outside
			// click.
			this._popupControl.Closed += new ToolStripDropDownClosedEventHandler(PopupControl_Closed);
		}

		#endregion Constructor

		#region Overridden Methods

		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
			// Rectangles are computed once the handle exists and the size is known.
			this.ResizeControl();
			this.Invalidate();
		}

		protected override void OnTextChanged(EventArgs eventArgs)
		{
			base.OnTextChanged(eventArgs);
			this.Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);

			Graphics g = e.Graphics;
			System.Drawing.Drawing2D.GraphicsState gs = null;

			if (g != null)
			{
				// The Graphics state is saved so the quality settings below are restored in the
				// finally block.
				gs = g.Save();

				try
				{
					g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
					g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBilinear;
					g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
					g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;
					g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;

					// Order matters: the clear shows ParentColor at the rounded corners, then the
					// frame, chevron and text each paint over what came before.
					g.Clear(this.parentColor);
					this.DrawCombo(ref g);
					this.DrawMenu(ref g);
					this.DrawText(ref g);

				}
				finally
				{
					if (g != null)
						if (gs != null)
							g.Restore(gs);
				}
				g = null;
				gs = null;
			}
		}

		#region OnResize

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			this.ResizeControl();
			this.Invalidate();
		}

		#endregion OnResize

		#region OnBackColorChanged

		protected override void OnBackColorChanged(EventArgs e)
		{
			// The popup list follows the control's BackColor, and OnFontChanged likewise keeps its
			// Font in step.
			if(_listBox != null)
				this._listBox.BackColor = this.BackColor;

			base.OnBackColorChanged(e);
		}

		#endregion OnBackColorChanged

		#region OnFontChanged

		protected override void OnFontChanged(EventArgs e)
		{
			if (_listBox != null)
				this._listBox.Font = this.Font;

			base.OnFontChanged(e);
		}

		#endregion OnFontChanged

		#region DisposeMethod

		/// <summary>
		/// Unhooks and disposes the list, host and popup whatever the disposing flag is, then nulls
		/// them so property getters fall back to their null branches.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (_listBox != null)
			{
				this._listBox.MouseClick -= new MouseEventHandler(ListBox_MouseClick);
				this._listBox.DisplayMemberChanged -= new EventHandler(ListBox_DisplayMemberChanged);
				this._listBox.DataSourceChanged -= new EventHandler(ListBox_DataSourceChanged);
				this._listBox.Dispose();
				this._listBox = null;
			}

			if (_controlHost != null)
			{
				this._controlHost.Dispose();
				this._controlHost = null;
			}

			if (_popupControl != null)
			{
				this._popupControl.Closed -= new ToolStripDropDownClosedEventHandler(PopupControl_Closed);
				this._popupControl.Dispose();
				this._popupControl = null;
			}

			base.Dispose(disposing);
		}

		#endregion DisposeMethod

		#region OnMouseDown

		protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
		{
			// Takes focus before deciding whether to toggle.
			this.Focus();

			// Control.MousePosition is in screen coordinates, so rectBtn is converted to screen
			// before the test.
			if (this.RectangleToScreen(this.rectBtn).Contains(Control.MousePosition) ||
				this.DropDownStyle == System.Windows.Forms.ComboBoxStyle.DropDownList)
			{
				// Toggles: open or just opened by a click means close; otherwise open and mark it
				// as opened by a click.
				if (this.IsDroppedDown | comboClicked)
				{
					comboClicked = false;
					this.IsDroppedDown = false;
				}
				else
				{
					comboClicked = true;
					this.IsDroppedDown = true;
				}
			}
		}

		#endregion OnMouseDown

		#region OnMouseHover

		protected override void OnMouseHover(EventArgs e)
		{
			base.OnMouseHover(e);
			this.isMouseHover = true;
			this.Invalidate();
		}

		#endregion OnMouseHover

		#region OnMouseEnter

		/// <summary>
		/// Hover and enter set the flag that DrawCombo uses to lighten the fill; leave clears it.
		/// </summary>
		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter(e);
			this.isMouseHover = true;
			this.Invalidate();
		}

		#endregion OnMouseEnter

		#region OnMouseLeave

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave(e);
			this.isMouseHover = false;
			this.Invalidate();
		}

		#endregion OnMouseLeave

		#endregion Overridden Methods

		#region Public Methods

		/// <summary>
		/// Unlike the other raisers, this passes this rather than the sender argument.
		/// </summary>
		public virtual void OnDroppedDown(object sender, EventArgs e)
		{
			if (DroppedDown != null)
				DroppedDown(this, e);
		}

		protected virtual void OnSelectedIndexChanged(object sender, EventArgs e)
		{
			if (SelectedIndexChanged != null)
				SelectedIndexChanged(sender, e);
		}

		protected virtual void OnSelectedItemChanged(object sender, EventArgs e)
		{
			if (SelectedItemChanged != null)
				SelectedItemChanged(sender, e);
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

		#endregion Public Methods

		#region Private Methods

		private void ListBox_MouseClick(object sender, MouseEventArgs e)
		{
			// Clicks that leave the list with no items or no selection are ignored.
			if (_listBox == null || _listBox.Items == null) return;
			if (_listBox.Items.Count == 0) return;
			if (_listBox.SelectedIndex < 0) return;

			// Goes through the setter so Text, _selectedIndex and SelectedIndexChanged all update.
			this.SelectedIndex = _listBox.SelectedIndex;
			if (this.DropDownStyle == System.Windows.Forms.ComboBoxStyle.DropDownList)
			{
				this.Invalidate(true);
			}

			this.IsDroppedDown = false;
			// Raised after SelectedIndexChanged on every accepted click, even when the same entry
			// is clicked again.
			OnSelectedItemChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// Rebinding or changing the display member can change the text of the selected entry, so
		/// Text is refreshed.
		/// </summary>
		private void ListBox_DisplayMemberChanged(object sender, EventArgs e)
		{
			if (_listBox == null) return;
			this.Text = _listBox.GetItemText(_listBox.SelectedIndex);
		}

		private void ListBox_DataSourceChanged(object sender, EventArgs e)
		{
			if (_listBox == null) return;
			this.Text = _listBox.GetItemText(_listBox.SelectedIndex);
		}

		private void PopupControl_Closed(object sender, ToolStripDropDownClosedEventArgs e)
		{
			// Writes the field directly to avoid the setter calling Close again.
			_isDroppedDown = false;
			this.Invalidate(true);
		}

		private Point CalculateDropPosition()
		{
			// By default the popup opens directly below the control.
			Point p = new Point(0, this.Height);

			// Flips above the control if it would pass the bottom of the primary screen's working
			// area; at screen Y 700 with height 25, a 150-pixel host and an 800-pixel area, 875
			// exceeds 800 and Y becomes -157.
			if (this.PointToScreen(new Point(0, 0)).Y + this.Height + this._controlHost.Height > Screen.PrimaryScreen.WorkingArea.Height)
			{
				p.Y = -this._controlHost.Height - 7;
			}

			return p;
		}

		#region ResizeMethod

		private void ResizeControl()
		{
			// For 90 by 25 with border 2: textArea is (2, 2, 73, 23) and rectBtn is (75, 0, 15,
			// 25).
			toggleArea = new Rectangle(0, 0, this.Width, this.Height);
			textArea = new Rectangle(border, border, this.Width - border - 15, this.Height - border);
			rectBtn = new Rectangle(this.Width - 15, 0, 15, this.Height);

		}

		#endregion ResizeMethod

		#region DrawCombo

		private void DrawCombo(ref Graphics g)
		{
			if (g == null) return;

			// Four quarter arcs of diameter thickness joined by straight edges, inset by border /
			// 2 so the stroke stays inside; with thickness 5 and border 2 the top-left arc box is
			// (1, 1, 5, 5).
			using (GraphicsPath gp = new GraphicsPath())
			{
				gp.AddArc(
					new Rectangle(toggleArea.X + border / 2, toggleArea.Y + border / 2, thickness, thickness),
					180, 90);
				gp.AddLine(
					toggleArea.X + thickness / 2, toggleArea.Y + border / 2,
					toggleArea.X + toggleArea.Width - thickness / 2, toggleArea.Y + border / 2);
				gp.AddArc(
					new Rectangle(toggleArea.X + toggleArea.Width - thickness - border / 2, toggleArea.Y + border / 2,
						thickness, thickness),
					270, 90);
				gp.AddLine(
					toggleArea.X + toggleArea.Width - border / 2, toggleArea.Y + thickness / 2,
					toggleArea.X + toggleArea.Width - border / 2, toggleArea.Y + toggleArea.Height - thickness / 2 - border / 2);
				gp.AddArc(
					new Rectangle(toggleArea.X + toggleArea.Width - thickness - border / 2,
						toggleArea.Y + toggleArea.Height - thickness - border / 2, thickness, thickness),
					0, 90);
				gp.AddLine(
					toggleArea.X + toggleArea.Width - thickness / 2, toggleArea.Y + toggleArea.Height - border / 2,
					toggleArea.X + thickness / 2, toggleArea.Y + toggleArea.Height - border / 2);
				gp.AddArc(
					new Rectangle(toggleArea.X + border / 2, toggleArea.Y + toggleArea.Height - thickness - border / 2,
						thickness, thickness),
					90, 90);
				gp.AddLine(
					toggleArea.X + border / 2, toggleArea.Y + toggleArea.Height - thickness / 2 - border / 2,
					toggleArea.X + border / 2, toggleArea.Y + thickness / 2);

				// Hovering fills with a lighter shade of BackColor.
				Color col = isMouseHover ? ControlPaint.Light(this.BackColor) : this.BackColor;

				using (SolidBrush brush = new SolidBrush(col))
				{
					g.FillPath(brush, gp);
				}
			}

			// The outline retraces the fill path's arcs and lines with a border-wide darker pen,
			// and is skipped when border is 0.
			if (border > 0)
			{
				using (Pen pn = new Pen(ControlPaint.Dark(this.BackColor), border))
				{
					g.DrawArc(pn,
						new Rectangle(toggleArea.X + border / 2, toggleArea.Y + border / 2, thickness, thickness), 180, 90);
					g.DrawLine(pn, toggleArea.X + thickness / 2, toggleArea.Y + border / 2, toggleArea.X + toggleArea.Width - thickness / 2, toggleArea.Y + border / 2);
					g.DrawArc(pn,
						new Rectangle(toggleArea.X + toggleArea.Width - thickness - border / 2, toggleArea.Y + border / 2,
							thickness, thickness),
						270, 90);
					g.DrawLine(pn,
						toggleArea.X + toggleArea.Width - border / 2, toggleArea.Y + thickness / 2,
						toggleArea.X + toggleArea.Width - border / 2, toggleArea.Y + toggleArea.Height - thickness / 2 - border / 2);
					g.DrawArc(pn,
						new Rectangle(toggleArea.X + toggleArea.Width - thickness - border / 2,
							toggleArea.Y + toggleArea.Height - thickness - border / 2, thickness, thickness),
						0, 90);
					g.DrawLine(pn,
						toggleArea.X + toggleArea.Width - thickness / 2, toggleArea.Y + toggleArea.Height - border / 2,
						toggleArea.X + thickness / 2, toggleArea.Y + toggleArea.Height - border / 2);
					g.DrawArc(pn,
						new Rectangle(toggleArea.X + border / 2, toggleArea.Y + toggleArea.Height - thickness - border / 2,
							thickness, thickness),
						90, 90);
					g.DrawLine(pn,
						toggleArea.X + border / 2, toggleArea.Y + toggleArea.Height - thickness / 2 - border / 2,
						toggleArea.X + border / 2, toggleArea.Y + thickness / 2);
				}
			}
		}

		#endregion DrawCombo

		#region DrawMenu

		private void DrawMenu(ref Graphics g)
		{
			if (g == null) return;

			// Draws a V chevron whose segments meet at (Width - 10, Height / 2 + 3); at 90 by 25
			// it runs (76, 10), (80, 15), (84, 10).
			using (Pen drawPen = new Pen(ControlPaint.Dark(this.BackColor), border))
			{
				g.DrawLine(drawPen,
					this.Width - 14, this.Height / 2 - 2,
					this.Width - 10, this.Height / 2 + 3);
				g.DrawLine(drawPen,
					this.Width - 10, this.Height / 2 + 3,
					this.Width - 6, this.Height / 2 - 2);
			}
		}

		#endregion DrawMenu

		#region DrawText

		private void DrawText(ref Graphics g)
		{
			if (g == null) return;
			// Nothing is drawn for null or empty text.
			if (string.IsNullOrEmpty(this.Text)) return;
			// A disabled control shows a lighter foreground colour.
			Color tColor = this.Enabled ? this.ForeColor : ControlPaint.Light(this.ForeColor);

			using (SolidBrush brush = new SolidBrush(tColor))
			{
				using (StringFormat sf = new StringFormat())
				{
					// Left-aligned and vertically centred within textArea.
					sf.Alignment = StringAlignment.Near;
					sf.LineAlignment = StringAlignment.Center;

					g.DrawString(this.Text, this.Font, brush, textArea, sf);
				}
			}
		}

		#endregion DrawText

		#endregion Private Methods
	}

	/// <summary>
	/// Carries an index with old and new integer values; setters are private, so values are fixed
	/// at construction.
	/// </summary>
	public class SliderEventArgs : EventArgs
	{
		public int Index
		{
			get;
			private set;
		}

		public int NewValue
		{
			get;
			private set;
		}

		public int OldValue
		{
			get;
			private set;
		}

		public SliderEventArgs(int index, int oldValue, int newValue)
		{
			this.Index = index;
			this.OldValue = oldValue;
			this.NewValue = newValue;
		}
	}

	/// <summary>
	/// Old and new double values, fixed at construction.
	/// </summary>
	public class KnobEventArgs : EventArgs
	{
		public double NewValue
		{
			get;
			private set;
		}

		public double OldValue
		{
			get;
			private set;
		}

		public KnobEventArgs(double oldValue, double newValue)
		{
			this.OldValue = oldValue;
			this.NewValue = newValue;
		}
	}

	/// <summary>
	/// Old and new double values, fixed at construction.
	/// </summary>
	public class FaderEventArgs : EventArgs
	{
		public double NewValue
		{
			get;
			private set;
		}

		public double OldValue
		{
			get;
			private set;
		}

		public FaderEventArgs(double oldValue, double newValue)
		{
			this.OldValue = oldValue;
			this.NewValue = newValue;
		}
	}

	#endregion Definitions
}

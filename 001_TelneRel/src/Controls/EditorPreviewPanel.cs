/*
 * Hosts EditorPictureBox children as hidden controls and paints them itself over a checkerboard
 * with safe-area guides, turning mouse and keyboard input into selection, move, resize and crop
 * edits. The selection lives in currentControls: mouse-down builds it by click, Ctrl-click or
 * rubber band and records offsets, mouse-move drives MoveControls, and mouse-up raises the changed
 * event that matches the drag flags. Hovering runs GetCursor, which stores in each box's Corner
 * the handle under the pointer and in bCropCorner whether it is a crop edge; MoveResizeCropControl
 * later reads both to choose between moving, ResizeControl and CropControl. Arrow and paging keys
 * nudge or resize the same list, while copy, paste, undo, select-all and delete shortcuts are only
 * forwarded as events. Colors follow the global palette and are reloaded whenever it changes.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Design;
using System.Reflection;
using System.Windows.Forms;
using System.IO;
using TelneRel.API;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
	public class EditorPreviewPanel : KryptonPanel
	{
		/// <summary>
		/// Shared signature of the four shortcut events raised from ProcessCmdKey; the Keys
		/// argument is the full keyData with its modifiers, for example Keys.C | Keys.Control.
		/// </summary>
		public delegate void OnKeysPressedHandler(Keys k);
		public event OnKeysPressedHandler OnCopyPressed;
		public event OnKeysPressedHandler OnPastePressed;
		public event OnKeysPressedHandler OnUndoPressed;
		public event OnKeysPressedHandler OnSelectAllPressed;

		/// <summary>
		/// Every list event below passes currentControls itself, not a copy, so a handler that
		/// edits the list edits the panel's selection, and a list kept by a handler goes stale once
		/// InitControls swaps in a new one.
		/// </summary>
		public delegate void OnControlCropChangedHandler(List<EditorPictureBox> c);
		public event OnControlCropChangedHandler OnControlCropChanged;

		public delegate void OnControlLocationChangedHandler(List<EditorPictureBox> c);
		public event OnControlLocationChangedHandler OnControlLocationChanged;

		public delegate void OnControlSizeChangedHandler(List<EditorPictureBox> c);
		public event OnControlSizeChangedHandler OnControlSizeChanged;

		public delegate void OnControlSelectedChangedHandler(List<EditorPictureBox> c);
		public event OnControlSelectedChangedHandler OnControlSelectedChanged;

		public delegate void OnControlSelectedChangingHandler(List<EditorPictureBox> c);
		public event OnControlSelectedChangingHandler OnControlSelectedChanging;

		public delegate void OnControlSelectedMouseDobuleClickHandler(List<EditorPictureBox> c);
		public event OnControlSelectedMouseDobuleClickHandler OnControlSelectedMouseDoubleClick;

		/// <summary>
		/// Raised on each drag step that is not a band drag; isResizing and isCropping carry the
		/// flags that ResizeControl and CropControl set during that step.
		/// </summary>
		public delegate void OnControlSelectedMouseMoveHandler(List<EditorPictureBox> c, MouseEventArgs e, bool isResizing, bool isCropping);
		public event OnControlSelectedMouseMoveHandler OnControlSelectedMouseMove;

		public delegate void OnControlSelectedMouseRightHandler(List<EditorPictureBox> c);
		public event OnControlSelectedMouseRightHandler OnControlSelectedMouseRight;

		public delegate void OnControlSelectedRemovedHandler(List<EditorPictureBox> c);
		public event OnControlSelectedRemovedHandler OnControlSelectedRemoved;

		/// <summary>
		/// Raised on mouse-up while a SetDragAndDrop object is pending; loc is the press point and
		/// rect is the band as it stands just before ResetSelectionRectangle clears it.
		/// </summary>
		public delegate void OnDragAndDropChangedHandler(object c, Point loc, Rectangle rect);
		public event OnDragAndDropChangedHandler OnDragAndDropChanged;

		public delegate void OnDragAndDropChangingHandler(object c);
		public event OnDragAndDropChangingHandler OnDragAndDropChanging;

		/// <summary>
		/// Raised from OnDragDrop after the box under the drop point has been made the only
		/// selected box.
		/// </summary>
		public delegate void OnExternalDragAndDropHandler(EditorPictureBox c, DragEventArgs drgevent);
		public event OnExternalDragAndDropHandler OnExternalDragAndDrop;

		#region Variabili private editor
		/// <summary>
		/// Number of checker squares across and down, recomputed by ResizeControls as size / square
		/// + 1.
		/// </summary>
		private int iWidth = 100;
		private int iHeight = 100;
		/// <summary>
		/// Palette colors set by InitColors: cAlternate fills the background, cNormal the painted
		/// checker squares, cControlSelected marks selection and the band, and cDrawLine outlines
		/// unselected boxes, draws the guides and fills the handles of the first selected box.
		/// </summary>
		private Color cAlternate;
		private Color cControlSelected;
		private Color cNormal;
		private Color cDrawLine;

		/// <summary>
		/// Modifier state copied from the last key event and read later by mouse code: Ctrl changes
		/// what a click does to the selection, Shift and Alt steer aspect ratio and anchoring in
		/// ResizeControl, and Shift makes CropControl move both sides.
		/// </summary>
		private bool bControlPressed = false;
		private bool bShiftPressed = false;
		private bool bAltPressed = false;
		/// <summary>
		/// Drawn size of one checker square; only ResizeControls refreshes it.
		/// </summary>
		private Size sSquare;

		/// <summary>
		/// True from OnMouseDown to OnMouseUp, and picks drag handling over hover handling in
		/// OnMouseMove.
		/// </summary>
		private bool bMouseDown = false;

		/// <summary>
		/// Start of the rubber band or of a pending drag-and-drop; Point.Empty means there is none,
		/// so a press exactly at (0,0) starts no band. rectSelection is the normalized band built
		/// from it.
		/// </summary>
		private Point pntStartSelection = Point.Empty;
		private Rectangle rectSelection = Rectangle.Empty;

		/// <summary>
		/// Re-entrancy guard: OnMouseMove returns at once while this is set.
		/// </summary>
		private bool bMouseMoving = false;
		/// <summary>
		/// Drag flags set by MoveResizeCropControl, ResizeControl and CropControl and read by
		/// OnMouseUp to pick which changed event to raise; a move with no button down clears them.
		/// </summary>
		private bool bIsMoving = false;
		private bool bIsResizing = false;
		private bool bIsCropping = false;
		/// <summary>
		/// Set by GetCursor when the pointer is on a crop edge in Crop mode; it makes
		/// MoveResizeCropControl crop instead of resize.
		/// </summary>
		private bool bCropCorner = false;

		/// <summary>
		/// Share of the box that cropping may remove: with 90 and a 200-pixel-wide box,
		/// pointMaximumCrop.X is 200 - 180 = 20, so the crop width may not go below 20.
		/// </summary>
		private double cropMaximumPercentage = 90;

		/// <summary>
		/// Box under the pointer found with no enabled or active filter, and the pointer position
		/// at which DrawToolTip places its description.
		/// </summary>
		private Control cMouseHover = null;
		private Point mPosition;
		/// <summary>
		/// Pending object and cursor from SetDragAndDrop; while the object is set a press starts a
		/// band instead of selecting, and the cursor replaces the hover cursor.
		/// </summary>
		private object currentDragDrop = null;
		private Cursor cursorDragDrop = null;
		#endregion

		#region Variabili "grafiche" non settabili dal toolbox
		/// <summary>
		/// Inset of the handle centers from the box edge; BorderAnchor keeps it at half the handle
		/// size, so 4 gives 2.
		/// </summary>
		private int iGap = 2;
		#endregion

		#region Variabili per la gestione per l'anchor
		/// <summary>
		/// Side of each handle square and the hit tolerance around it in GetCursor: with 4, a
		/// handle is hit within 4 pixels either side of its center.
		/// </summary>
		private int _borderAnchor = 4;
		#endregion

		#region Variabili per la gestione per la preview
		private int _squareSize = 10;
		/// <summary>
		/// Inset on each side, in percent of width and height, of the internal and external
		/// safe-area rectangles built by ResizeControls.
		/// </summary>
		private int _internalSafeAreaPercentage = 10;
		private int _externalSafeAreaPercentage = 5;
		/// <summary>
		/// When true, OnPaint skips the background, checkerboard and guides and draws only boxes
		/// and the band.
		/// </summary>
		private bool _isTransparent = false;
		#endregion

		#region Variabili interne
		/// <summary>
		/// The selection. Index 0 is the reference box for AlignControls and the one drawn with
		/// filled handles. Most public methods do nothing while it is null, though the constructor
		/// already sets an empty list.
		/// </summary>
		private List<EditorPictureBox> currentControls = null;
		/// <summary>
		/// Both rectangles and the guide segments in linesArea are rebuilt by ResizeControls; each
		/// linesArea entry is a two-point segment.
		/// </summary>
		private Rectangle rectSafeInternalArea;
		private Rectangle rectSafeExternalArea;
		private List<Point[]> linesArea;
		/// <summary>
		/// Step in pixels for arrow keys; the paging and Home/End keys use ten times it.
		/// </summary>
		private Size _movingpixelsgap = new Size(1, 1);
		/// <summary>
		/// Crop cursors added in the order left, up, right, down; a cursor that fails to load is
		/// not added, and GetCursor falls back to SizeAll when the list is shorter than the index
		/// it wants.
		/// </summary>
		private List<Cursor> crops = null;
		/// <summary>
		/// Lets hit testing pick disabled children; the rubber band skips disabled boxes whatever
		/// this says.
		/// </summary>
		private bool _allowSelectDisabledControls = false;
		/// <summary>
		/// When false, Ctrl+Z is not taken by ProcessCmdKey and goes on to the base class.
		/// </summary>
		private bool _allowUndoShortcut = false;
		#endregion

		#region Costruttore
		public EditorPreviewPanel()
			: base()
		{
			// All drawing happens in OnPaint into a double buffer; ResizeRedraw repaints
			// everything on resize because the checkerboard and guides depend on the size.
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.ResizeRedraw, true);
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			SetStyle(ControlStyles.Selectable, true);

			// Focusable so key events reach the panel; OnMouseDown also calls Focus.
			this.TabStop = true;

			UpdateStyles();

			// Aspect is read only by ResizeControls, so a later change shows at the next resize or
			// safe-area change.
			Type = TypePreviewPanel.Editor;
			Aspect = TypeVideoFormat.narrow;
			BackColor = Color.Transparent;
			linesArea = new List<Point[]>();
			AllowDrop = true;
			// Dispose(true) removes this subscription again.
			KryptonManager.GlobalPaletteChanged += new System.EventHandler(KryptonManager_GlobalPaletteChanged);
			// Colors first so the first paint has them, then an empty selection list, then the
			// crop cursors that GetCursor indexes.
			InitColors();
			InitControls();
			InitCursors();
		}

		~EditorPreviewPanel()
		{
			KryptonManager.GlobalPaletteChanged -= new System.EventHandler(KryptonManager_GlobalPaletteChanged);
		}
		#endregion

		#region Properties
		/// <summary>
		/// Negative values become 0 and iGap follows as the integer half, so 5 gives 2; nothing is
		/// repainted here.
		/// </summary>
		public int BorderAnchor
		{
			get { return _borderAnchor; }
			set
			{
				if(value < 0) value = 0;
				_borderAnchor = value;
				iGap = _borderAnchor / 2;
			}
		}

		/// <summary>
		/// Zero or less turns the checkerboard off in OnPaint; the drawn square size follows only
		/// at the next ResizeControls.
		/// </summary>
		public int SquareSize
		{
			get { return _squareSize; }
			set { _squareSize = value; }
		}
		/// <summary>
		/// Negative values become 0 and the guides are rebuilt at once; there is no upper bound,
		/// and above 50 the rectangle gets a negative width and height.
		/// </summary>
		public int InternalSafeAreaPercentage
		{
			get { return _internalSafeAreaPercentage; }
			set
			{
				if(value < 0) value = 0;
				_internalSafeAreaPercentage = value;
				ResizeControls();
			}
		}
		public int ExternalSafeAreaPercentage
		{
			get { return _externalSafeAreaPercentage; }
			set
			{
				if(value < 0) value = 0;
				_externalSafeAreaPercentage = value;
				ResizeControls();
			}
		}

		public bool IsTransparent { get { return _isTransparent; } set { _isTransparent = value; } }

		/// <summary>
		/// Returns the live list, not a copy.
		/// </summary>
		public List<EditorPictureBox> SelectedControls
		{
			get { return currentControls; }
		}
		#endregion

		#region Public Properties
		/// <summary>
		/// Mode such as Editor, Crop or Static; it picks cursors in GetCursor, whether drags move
		/// boxes (Static does not), crop painting and outline styles.
		/// </summary>
		public TypePreviewPanel Type { get; set; }
		public TypeVideoFormat Aspect { get; set; }

		/// <summary>
		/// A zero or negative part becomes 1: (0, 5) is stored as (1, 5), and Size.Empty as (1, 1).
		/// </summary>
		public Size MovingPixelsGap
		{
			get { return _movingpixelsgap; }
			set
			{
				if(value.IsEmpty) value = new Size(1, 1);
				if(value.Width <= 0) value = new Size(1, value.Height);
				if(value.Height <= 0) value = new Size(value.Width, 1);

				_movingpixelsgap = value;
			}
		}

		public bool AllowSelectDisabledControls
		{
			get { return _allowSelectDisabledControls; }
			set { _allowSelectDisabledControls = value; }
		}

		public bool AllowUndoShortcut
		{
			get { return _allowUndoShortcut; }
			set { _allowUndoShortcut = value; }
		}
		#endregion

		#region Public Methods
		/// <summary>
		/// Tries the EditorPictureBox ordering first and falls back to the Enabled ordering only
		/// when that fails because some child is another type; layout is suspended so the repeated
		/// SetChildIndex calls do not each lay out the panel.
		/// </summary>
		public void Sort()
		{
			SuspendLayout();
			if(!SortEditorPictureBoxControls())
				SortControls();
			ResumeLayout();
		}

		/// <summary>
		/// Removing the children also drops each from the selection through OnControlRemoved; a new
		/// empty selection follows.
		/// </summary>
		public void Reset()
		{
			Controls.Clear();
			InitControls();
			Invalidate();
		}

		/// <summary>
		/// Adds every EditorPictureBox child, masks, inactive and disabled ones included, unlike
		/// the rubber band, and raises OnControlSelectedChanged once after the loop.
		/// </summary>
		public void SelectAll()
		{
			if(currentControls == null) return;

			foreach(Control c in this.Controls)
			{
				if(c == null) continue;
				EditorPictureBox pic = c as EditorPictureBox;
				if(pic == null) continue;
				// false keeps SelectPictureBox quiet so only one notification follows.
				SelectPictureBox(ref pic, false);
				pic = null;
			}

			if(OnControlSelectedChanged != null)
				OnControlSelectedChanged(currentControls);

			Invalidate();
		}

		/// <summary>
		/// With bReInit the old selection is replaced by an empty one, so c becomes the only
		/// selected box; without it c is added. A control that is not an EditorPictureBox casts to
		/// null and is ignored.
		/// </summary>
		public void SelectControl(Control c, bool bReInit)
		{
			if(bReInit) InitControls();

			if(c == null) return;
			if(currentControls == null) return;

			EditorPictureBox pic = c as EditorPictureBox;

			SelectPictureBox(ref pic, true);
			pic = null;

			Invalidate();
		}

		/// <summary>
		/// Gives every selected box the same location and size; no event is raised and nothing is
		/// repainted.
		/// </summary>
		public void SetGroupArea(Point loc, Size sz)
		{
			if(currentControls == null) return;

			for(int i = 0; i < currentControls.Count; i++)
			{
				EditorPictureBox pic = currentControls[i];
				if(pic == null) continue;
				pic.Location = loc;
				pic.Size = sz;
				pic = null;
			}
		}

		/// <summary>
		/// Maps each alignment to one of the Move helpers, which step a box outward from the
		/// internal safe area to the external one to the panel edge depending on where it already
		/// is; one repaint and one location event follow for the whole selection.
		/// </summary>
		public void SetToSafeArea(ContentAlignment aStyle)
		{
			if(currentControls == null) return;

			for(int i = 0; i < currentControls.Count; i++)
			{
				EditorPictureBox pic = currentControls[i];
				if(pic == null) continue;

				if(aStyle == ContentAlignment.BottomLeft)
				{
					MoveBottom(pic);
				}
				else if(aStyle == ContentAlignment.BottomCenter)
				{
					MoveHorizontalCenter(pic);
				}
				else if(aStyle == ContentAlignment.BottomRight)
				{
					MoveBottom(pic);
				}
				else if(aStyle == ContentAlignment.MiddleLeft)
				{
					MoveLeft(pic);
				}
				else if(aStyle == ContentAlignment.MiddleCenter)
				{
					MoveVerticalCenter(pic);
				}
				else if(aStyle == ContentAlignment.MiddleRight)
				{
					MoveRight(pic);
				}
				else if(aStyle == ContentAlignment.TopLeft)
				{
					MoveTop(pic);
				}
				else if(aStyle == ContentAlignment.TopCenter)
				{
					MoveHorizontalCenter(pic);
				}
				else if(aStyle == ContentAlignment.TopRight)
				{
					MoveTop(pic);
				}

				pic = null;
			}

			Invalidate();
			if(OnControlLocationChanged != null)
				OnControlLocationChanged(currentControls);
		}

		/// <summary>
		/// Acts only when exactly one box is selected; its nested Box children move by the same
		/// delta.
		/// </summary>
		public void MoveControl(Point loc)
		{
			if(currentControls == null) return;
			if(currentControls.Count != 1) return;

			EditorPictureBox pic = currentControls[0];
			if(pic == null) return;

			MoveEditorPictureBox(pic, loc);
			pic = null;

			Invalidate();
			if(OnControlLocationChanged != null)
				OnControlLocationChanged(currentControls);
		}

		/// <summary>
		/// Aligns the other selected boxes to the first, which stays put. None centers on it: a
		/// 100x50 first box at (10,10) puts a 40x20 box at (40,25). Right and Bottom line up far
		/// edges. Combined flags such as Top | Left match no branch and move nothing.
		/// </summary>
		public void AlignControls(AnchorStyles aStyle)
		{
			if(currentControls == null) return;
			if(currentControls.Count <= 1) return;

			EditorPictureBox picFirst = currentControls[0];
			if(picFirst == null) return;
			for(int i = 1; i < currentControls.Count; i++)
			{
				EditorPictureBox pic = currentControls[i];
				if(pic == null) continue;

				if(aStyle == AnchorStyles.None)
				{
					pic.Location = new Point(picFirst.Location.X + (picFirst.Size.Width - pic.Size.Width) / 2, picFirst.Location.Y + (picFirst.Size.Height - pic.Size.Height) / 2);
				}
				else if(aStyle == AnchorStyles.Left)
				{
					pic.Location = new Point(picFirst.Location.X, pic.Location.Y);
				}
				else if(aStyle == AnchorStyles.Top)
				{
					pic.Location = new Point(pic.Location.X, picFirst.Location.Y);
				}
				else if(aStyle == AnchorStyles.Right)
				{
					pic.Location = new Point(picFirst.Location.X + picFirst.Size.Width - pic.Size.Width, pic.Location.Y);
				}
				else if(aStyle == AnchorStyles.Bottom)
				{
					pic.Location = new Point(pic.Location.X, picFirst.Location.Y + picFirst.Size.Height - pic.Size.Height);
				}
				pic = null;
			}
			picFirst = null;

			if(OnControlLocationChanged != null)
				OnControlLocationChanged(currentControls);

		}

		/// <summary>
		/// Renders the whole panel to a bitmap and encodes it; a different size is made by scaling
		/// that full bitmap, not by cropping. Returns null for an empty size, a zero-sized panel or
		/// any failure while rendering or encoding.
		/// </summary>
		public byte[] GetImage(ImageFormat imgFormat, Size sz)
		{
			byte[] b = null;
			if(this.Controls == null) return b;
			if(sz.IsEmpty) return b;
			if(this.Width == 0 || this.Height == 0) return b;

			try
			{
				using(Bitmap bmp = new Bitmap(this.Width,this.Height))
				{
					this.DrawToBitmap(bmp, new Rectangle(0, 0, this.Width, this.Height));

					if(sz.Width== this.Width && sz.Height == this.Height)
					{
						using(MemoryStream ms = new MemoryStream())
						{
							bmp.Save(ms,imgFormat);
							b = ms.ToArray();
						}
					}
					else
					{
						// The Bitmap(image, width, height) constructor resamples the full render
						// to the requested size.
						using(Bitmap bCopy = new Bitmap(bmp,sz.Width,sz.Height))
						{
							using(MemoryStream ms = new MemoryStream())
							{
								bCopy.Save(ms,imgFormat);
								b = ms.ToArray();
							}
						}
					}
				}
			}
#pragma warning disable 168
			catch(Exception ex)
#pragma warning restore 168
			{
				b = null;
			}

			return b;
		}

		public byte[] GetImage(ImageFormat imgFormat)
		{
			// At the panel's own size, so the unscaled branch is taken.
			return GetImage(imgFormat, new Size(this.Width, this.Height));
		}

		/// <summary>
		/// Takes each selected box off the panel; OnControlRemoved deletes it from currentControls
		/// during the loop.
		/// </summary>
		public void RemoveSelectedControls()
		{
			if(currentControls == null) return;

			// A copy is walked, since each removal takes the item out of currentControls too.
			foreach(EditorPictureBox c in currentControls.ToArray())
			{
				if(c == null) continue;
				this.Controls.Remove(c);
			}

			// A new empty list replaces the selection; no selection event is raised here.
			InitControls();
		}

		/// <summary>
		/// Searches only the selected boxes and compares Tag by reference, so an unselected box
		/// with that tag stays.
		/// </summary>
		public void RemoveControl(object oTag)
		{
			if(currentControls == null) return;
			if(oTag == null) return;

			foreach(EditorPictureBox c in currentControls)
			{
				if(c == null) continue;
				if(c.Tag != oTag) continue;

				this.Controls.Remove(c);
				// Leaving the loop right after Remove is required: OnControlRemoved has just
				// changed currentControls, and going on with the foreach would throw.
				break;
			}
		}

		/// <summary>
		/// Returns the first child in Controls order whose Tag is the same object; a boxed value
		/// such as an int matches only that very boxed instance.
		/// </summary>
		public Control GetControl(object oTag)
		{
			Control cRet = null;
			if(this.Controls == null || this.Controls.Count == 0) return cRet;
			if(oTag == null) return cRet;

			foreach(Control c in this.Controls)
			{
				if(c == null) continue;
				if(c.Tag == oTag)
				{
					cRet = c;
					break;
				}
			}

			return cRet;
		}

		/// <summary>
		/// Arms or clears a pending drag-and-drop; passing (null, null) clears it, and a
		/// right-button press also clears it.
		/// </summary>
		public void SetDragAndDrop(object obj, Cursor c)
		{
			currentDragDrop = obj;
			cursorDragDrop = c;
		}
		#endregion

		#region Events

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);

			if(e.Control == null) return;

			// Children are hidden so that only OnPaint draws them; all hit testing goes through
			// their Bounds.
			e.Control.Visible = false;

			Invalidate();
		}

		protected override void OnControlRemoved(ControlEventArgs e)
		{
			base.OnControlRemoved(e);

			// Drops a removed box from the selection so it is no longer painted or moved as
			// selected.
			EditorPictureBox c = e.Control as EditorPictureBox;
			if(c != null)
			{
				if(currentControls != null)
				{
					if(currentControls.Contains(c)) currentControls.Remove(c);
				}
			}
			c = null;

			Invalidate();
		}

		protected override bool IsInputKey(Keys keyData)
		{
			// Arrow keys would normally move focus between controls; claiming them as input keys
			// lets OnKeyDown nudge the selection.
			if((keyData == Keys.Up) || (keyData == Keys.Down))
				return true;
			else if((keyData == Keys.Left) || (keyData == Keys.Right))
				return true;
			else
				return base.IsInputKey(keyData);
		}

		protected override void OnEnter(EventArgs e)
		{
			// Repaints on focus change.
			Invalidate();

			base.OnEnter(e);
		}

		protected override void OnLeave(EventArgs e)
		{
			Invalidate();

			base.OnLeave(e);
		}

		/// <summary>
		/// With a button down, either grows the band and reselects what it fully encloses or drags
		/// the selection. Otherwise it picks the hover cursor, which also stores the handle under
		/// the pointer in that box's Corner for the next drag, and updates the tooltip target.
		/// </summary>
		protected override void OnMouseMove(MouseEventArgs e)
		{
			if(bMouseMoving) return;
			bMouseMoving = true;

			base.OnMouseMove(e);

			if(bMouseDown)
			{
				// A non-empty start point means the press landed on empty space or a drag-and-drop
				// is pending, so this is a band drag.
				if(!pntStartSelection.IsEmpty)
				{
					CalcSelectionRectangle(e.Location);
					CheckSelectControls();
				}
				else
				{
					// Static panels still report the drag through the event but leave the boxes
					// where they are.
					if(Type != TypePreviewPanel.Static) MoveControls(currentControls, e.Location);
					if(OnControlSelectedMouseMove != null) OnControlSelectedMouseMove(currentControls, e, bIsResizing,bIsCropping);
				}

				bMouseMoving = false;
			}
			else
			{
				// Hovering clears the flags left by the last drag, after OnMouseUp has already
				// read them.
				bIsMoving = false;
				bIsResizing = false;
				bIsCropping = false;

				// The cursor comes from the topmost selectable box, while the tooltip target below
				// uses no filter, so masks and inactive boxes still show their description.
				EditorPictureBox pic = GetTabIndexChildAtPoint(e.Location) as EditorPictureBox;
				if(cursorDragDrop != null)
					Cursor = cursorDragDrop;
				else
					Cursor = GetCursor(pic, e.Location);
				pic = null;

				bool bInvalidate = false;

				// Repaint to erase a tooltip that was showing or to draw a new one.
				if(cMouseHover != null)
					bInvalidate = true;
				cMouseHover = GetTabIndexChildAtPoint(e.Location, false);
				if(cMouseHover != null)
				{
					mPosition = e.Location;
					bInvalidate = true;
				}

				if(bInvalidate)
					Invalidate();

				bMouseMoving = false;
			}
		}

		/// <summary>
		/// Focus comes first so keys then act on the new selection. A click on a box without Ctrl
		/// replaces the selection with it and with Ctrl adds it, while Ctrl without Shift on an
		/// already selected box removes it. A click on empty space clears the selection and starts
		/// a band.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			Focus();
			base.OnMouseDown(e);

			if(currentDragDrop != null)
			{
				if(e.Button == System.Windows.Forms.MouseButtons.Right)
					SetDragAndDrop(null, null);

				if(this.OnDragAndDropChanging != null)
					OnDragAndDropChanging(currentDragDrop);
			}

			if(currentDragDrop != null)
			{
				pntStartSelection = e.Location;
			}
			else
			{
				if(OnControlSelectedChanging != null)
					OnControlSelectedChanging(currentControls);

				// Middle and extra buttons stop here, after OnControlSelectedChanging, and leave
				// bMouseDown false.
				if(e.Button != System.Windows.Forms.MouseButtons.Left && e.Button != System.Windows.Forms.MouseButtons.Right) return;

				EditorPictureBox pic = GetTabIndexChildAtPoint(e.Location) as EditorPictureBox;

				if(currentControls != null && pic != null)
				{
					if(!currentControls.Contains(pic))
					{
						// Replacing the list rather than clearing it means a handler still holding
						// the old list keeps seeing the old selection.
						if(!bControlPressed) InitControls();
						currentControls.Add(pic);
					}
					else
					{
						if(bControlPressed & !bShiftPressed) currentControls.Remove(pic);
					}

					pntStartSelection = Point.Empty;
				}
				else
				{
					InitControls();
					pntStartSelection = e.Location;
				}
				pic = null;

				if(OnControlSelectedChanged != null)
					OnControlSelectedChanged(currentControls);

				// Offsets must be taken at press time: a press 5 pixels right of a box at x=100
				// stores -5, and a drag to x=150 then puts the box at 150 - 5 = 145.
				SetOffset(currentControls, e.Location);
			}

			bMouseDown = true;
		}

		/// <summary>
		/// Ends a press: reports a pending drag-and-drop band, clears the band, then for the left
		/// button commits whichever gesture the drag flags record.
		/// </summary>
		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp(e);
			bMouseDown = false;

			if(currentDragDrop != null)
			{
				if(this.OnDragAndDropChanged != null)
					OnDragAndDropChanged(currentDragDrop, pntStartSelection, rectSelection);
			}

			// The band is cleared only after OnDragAndDropChanged has read it.
			ResetSelectionRectangle();

			if(e.Button == System.Windows.Forms.MouseButtons.Left)
			{
				if(currentControls == null) return;

				if(bIsMoving)
				{
					foreach(EditorPictureBox pic in currentControls)
					{
						if(pic == null) continue;
						// Center is rebuilt from the final location with integer halves: a 101x51
						// box at (10,10) gets (60,35).
						pic.Center = new Point(pic.Location.X + pic.Size.Width / 2, pic.Location.Y + pic.Size.Height / 2);

					}
					if(OnControlLocationChanged != null)
						OnControlLocationChanged(currentControls);
				}
				else if(bIsResizing)
				{
					foreach(EditorPictureBox pic in currentControls)
					{
						if(pic == null) continue;
						// During the drag only CurrentSize and CurrentLocation changed; AutoSet is
						// called on each box before the size event.
						pic.AutoSet();
					}

					if(OnControlSizeChanged != null)
						OnControlSizeChanged(currentControls);

					bIsResizing = false;
				}
				else if(bIsCropping)
				{
					// A refused last crop step cleared bIsCropping, in which case no crop event is
					// raised.
					if(OnControlCropChanged != null)
						OnControlCropChanged(currentControls);

					bIsCropping = false;
				}

				Invalidate();

			}
			else if(e.Button == System.Windows.Forms.MouseButtons.Right)
			{
				// Raised even when the selection is empty.
				if(OnControlSelectedMouseRight != null)
					OnControlSelectedMouseRight(currentControls);
			}
		}

		protected override void OnMouseDoubleClick(MouseEventArgs e)
		{
			base.OnMouseDoubleClick(e);

			// Raised with the selection as the preceding press left it.
			if(OnControlSelectedMouseDoubleClick != null)
				OnControlSelectedMouseDoubleClick(currentControls);
		}

		protected override void OnDragDrop(DragEventArgs drgevent)
		{
			base.OnDragDrop(drgevent);

			// Only a drop onto a box is handled: the screen point is turned into client
			// coordinates, the box there (found with no filter) becomes the only selection, and
			// the host then handles the data.
			if(drgevent == null || drgevent.Data == null) return;
			if(drgevent.Effect == DragDropEffects.None) return;

			EditorPictureBox pic = GetTabIndexChildAtPoint(PointToClient(new Point(drgevent.X, drgevent.Y)), false) as EditorPictureBox;
			if(pic == null) return;
			SelectControl(pic,true);

			if(OnExternalDragAndDrop != null)
				OnExternalDragAndDrop(pic, drgevent);

			pic = null;
		}

		protected override void OnDragEnter(DragEventArgs drgevent)
		{
			base.OnDragEnter(drgevent);
		}

		protected override void OnDragOver(DragEventArgs drgevent)
		{
			base.OnDragOver(drgevent);

			if(drgevent == null || drgevent.Data == null) return;
			// Offers Copy for file lists and text and None for anything else, which OnDragDrop
			// then ignores.
			if(drgevent.Data.GetDataPresent(DataFormats.FileDrop))
				drgevent.Effect = DragDropEffects.Copy;
			else if(drgevent.Data.GetDataPresent(DataFormats.Text))
				drgevent.Effect = DragDropEffects.Copy;
			else
				drgevent.Effect = DragDropEffects.None;
		}

		protected override void OnDragLeave(EventArgs e)
		{
			base.OnDragLeave(e);
		}

		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			bool Handled = false;

			// Only messages with id 256 are examined; every other message goes straight to the
			// base class.
			if(msg.Msg == 256)
			{
				if(keyData == (Keys.C | Keys.Control))
				{
					if(OnCopyPressed != null)
						OnCopyPressed(keyData);

					// Returning true marks the key as handled even with no subscriber, so the
					// shortcut goes no further.
					return true;
				}
				else if(keyData == (Keys.V | Keys.Control))
				{
					if(OnPastePressed != null)
						OnPastePressed(keyData);

					return true;
				}
				else if(_allowUndoShortcut && keyData == (Keys.Z | Keys.Control))
				{
					if(OnUndoPressed != null)
						OnUndoPressed(keyData);

					return true;
				}
				else if(keyData == (Keys.A | Keys.Control))
				{
					if(OnSelectAllPressed != null)
						OnSelectAllPressed(keyData);

					return true;
				}
				else if(keyData == Keys.Cancel | keyData == Keys.Delete)
				{
					if(OnControlSelectedRemoved != null)
						OnControlSelectedRemoved(currentControls);

					Invalidate();
					return true;
				}
			}

			return base.ProcessCmdKey(ref msg, keyData);
		}

		/// <summary>
		/// Copies the modifiers, then moves or resizes the selection. Without Ctrl the location
		/// event is raised for any key at all; with Ctrl only the navigation keys commit, calling
		/// AutoSet on each box and raising the size event.
		/// </summary>
		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			// With no selection list, even the modifier flags keep their old values.
			if(currentControls == null) return;

			bControlPressed = e.Control;
			bShiftPressed = e.Shift;
			bAltPressed = e.Alt;

			// The keys that ControlKeyDown turns into a resize when Ctrl is held.
			bool isAnchorChanging = ((e.KeyCode == Keys.Left) |
					(e.KeyCode == Keys.Right) |
					(e.KeyCode == Keys.Up) |
					(e.KeyCode == Keys.Down) |
					(e.KeyCode == Keys.Home) |
					(e.KeyCode == Keys.End) |
					(e.KeyCode == Keys.PageUp) |
					(e.KeyCode == Keys.PageDown));

			ControlKeyDown(currentControls, e);

			if(!e.Control)
			{
				if(OnControlLocationChanged != null)
					OnControlLocationChanged(currentControls);
			}
			else
			{
				if(isAnchorChanging)
				{
					foreach(EditorPictureBox pic in currentControls)
					{
						if(pic == null) continue;
						pic.AutoSet();
					}

					if(OnControlSizeChanged != null)
						OnControlSizeChanged(currentControls);
				}
			}

			Invalidate();
		}

		protected override void OnKeyUp(KeyEventArgs e)
		{
			base.OnKeyUp(e);

			// Refreshing the flags on release keeps a later click from still seeing Ctrl as held.
			bControlPressed = e.Control;
			bShiftPressed = e.Shift;
			bAltPressed = e.Alt;
		}

		protected override void OnPaletteChanged(EventArgs e)
		{
			base.OnPaletteChanged(e);
			// Both a palette change on this control and the global change below reload the colors.
			InitColors();
		}

		protected override void OnResize(EventArgs eventargs)
		{
			base.OnResize(eventargs);

			// The guides and checker sizes depend on the panel size.
			ResizeControls();
		}

		/// <summary>
		/// Layers from bottom to top: background and checkerboard unless transparent, each box's
		/// image and outline in child order so later children cover earlier ones, the resize
		/// preview, the band, then the safe-area rectangles and guide lines. Any exception falls
		/// back to base painting, and the Graphics state is restored in every case.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			if(e == null || e.Graphics == null) return;
			
			Graphics g = e.Graphics;
			GraphicsState gs = g.Save();

			try
			{
				// Antialiasing is turned on only when the palette does not use system colors.
				if(KryptonManager.CurrentGlobalPalette != null && !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
				{
					// Ask for maximum smoothing mode and high quality rendering
					g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
					g.SmoothingMode = SmoothingMode.AntiAlias;
				}

				if(!_isTransparent)
				{
					using(SolidBrush sb = new SolidBrush(cAlternate))
					{
						g.FillRectangle(sb, new Rectangle(0, 0, this.Width, this.Height));
					}

					if(_squareSize > 0)
					{
						for(int x = 0; x < Width; x += _squareSize)
						{
							for(int y = 0; y < Height; y += _squareSize)
							{
								// A square is painted when its column and row indexes have the
								// same parity: with size 10, (20,0) is column 2, row 0 and is
								// painted, while (10,0) is not.
								bool b = ((x / _squareSize % 2) == 0 && (y / _squareSize % 2) == 0) | ((x / _squareSize % 2) == 1 && (y / _squareSize % 2) == 1);
								if(b)
								{
									using(SolidBrush sb = new SolidBrush(cNormal))
									{
										g.FillRectangle(sb, new Rectangle(new Point(x, y), sSquare));
									}
								}
							}
						}
					}
				}

				EditorPictureBox pic;
				if(this.Controls != null)
				{
					for(int i = 0; i < Controls.Count; i++)
					{
						Control c = this.Controls[i];
						if(c == null) continue;
						pic = c as EditorPictureBox;
						if(pic == null) continue;

						if(currentControls != null && currentControls.Contains(pic))
						{
							// The first selected box is the alignment reference, and its handles
							// are drawn filled to show it.
							bool bFirst = currentControls.IndexOf(pic) == 0;
							DrawControl(g, pic, DashStyle.Dash, cControlSelected, true, true, bFirst);

							//disegna un rettangolo vuoto solamente se sta ridimensionando
							if(bIsResizing)
							{
								// The preview uses CurrentLocation and CurrentSize, which
								// ResizeControl updates while the committed bounds stay as they
								// were.
								Rectangle r = new Rectangle(pic.CurrentLocation, pic.CurrentSize);
								DrawTransparentImage(g, c, r, 0.5f);

								using(Pen p = new Pen(cControlSelected))
								{
									p.DashStyle = DashStyle.Dash;
									g.DrawRectangle(p, r);
								}
							}
						}
						else
						{
							DrawControl(g, c, DashStyle.Solid, cDrawLine, false, true, false);
						}

						pic = null;
						c = null;
					}
				}

				if(!rectSelection.IsEmpty)
				{
					using(Pen p = new Pen(cControlSelected))
					{
						p.DashStyle = DashStyle.Dot;
						p.DashOffset = 0.6f;
						g.DrawRectangle(p, rectSelection);
					}
				}

				if(!_isTransparent)
				{
					// Guides are drawn at alpha 125 over cDrawLine.
					using(Pen p = new Pen(Color.FromArgb(125, cDrawLine)))
					{
						g.DrawRectangle(p, rectSafeExternalArea);
						g.DrawRectangle(p, rectSafeInternalArea);

						if(linesArea != null)
							foreach(Point[] pArr in linesArea)
							{
								if(pArr == null) continue;
								g.DrawLine(p, pArr[0], pArr[1]);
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
				if(g != null && gs != null) g.Restore(gs);
			}
			g = null;
			gs = null;
		}
		#endregion

		#region Disposing
		protected override void Dispose(bool disposing)
		{
			// Only an explicit Dispose removes the palette subscription.
			if (disposing) KryptonManager.GlobalPaletteChanged -= new System.EventHandler(KryptonManager_GlobalPaletteChanged);
			if(cMouseHover != null)
				cMouseHover.Dispose();
			cMouseHover = null;

			// Cursors are taken from the front and disposed one by one; the loop stops at a null
			// entry.
			if(crops != null)
				while(crops.Count > 0)
				{
					Cursor c = crops[0];
					if(c == null) break;
					crops.RemoveAt(0);
					c.Dispose();
					c = null;
				}
			crops = null;

			base.Dispose(disposing);
		}
		#endregion

		void KryptonManager_GlobalPaletteChanged(object sender, EventArgs e)
		{
			InitColors();
		}

		#region Inits
		private void InitControls()
		{
			// A new list rather than a cleared one, so references taken earlier are left alone.
			currentControls = new List<EditorPictureBox>();
		}

		/// <summary>
		/// Rebuilds everything that depends on the panel size: checker counts, the two safe-area
		/// rectangles and the guide segments.
		/// </summary>
		private void ResizeControls()
		{
			// With the default square size of 10 and a width of 95, iWidth is 10. A SquareSize of
			// zero or less draws no checkerboard, as in OnPaint, and keeps the counts.
			if(_squareSize > 0)
			{
				iWidth = (Width / _squareSize) + 1;
				iHeight = (Height / _squareSize) + 1;
			}
			sSquare = new Size(_squareSize, _squareSize);

			//External SafeArea
			int cw = (int)(Width * (double)_externalSafeAreaPercentage / 100);
			int ch = (int)(Height * (double)_externalSafeAreaPercentage / 100);
			rectSafeExternalArea = new Rectangle(cw, ch, Width - (cw * 2), Height - (ch * 2));

			//Internal SafeArea
			int iw = (int)(Width * (double)_internalSafeAreaPercentage / 100);
			int ih = (int)(Height * (double)_internalSafeAreaPercentage / 100);
			rectSafeInternalArea = new Rectangle(iw, ih, Width - (iw * 2), Height - (ih * 2));

			linesArea = new List<Point[]>();

			Point[]pArr = new Point[2];
			// Tick marks cross the middle of each external edge with half length ch / 2; at
			// 800x600 the top tick runs at x = 400 from y = 15 to 45.
			pArr[0] = new Point(Width / 2, rectSafeExternalArea.Y - ch / 2);
			pArr[1] = new Point(Width / 2, rectSafeExternalArea.Y + ch / 2);
			linesArea.Add(pArr);
			pArr = null;

			pArr = new Point[2];
			pArr[0] = new Point(Width / 2, rectSafeExternalArea.Height + rectSafeExternalArea.Y - ch / 2);
			pArr[1] = new Point(Width / 2, rectSafeExternalArea.Height + rectSafeExternalArea.Y + ch / 2);
			linesArea.Add(pArr);
			pArr = null;

			pArr = new Point[2];
			// The left and right ticks also take their length from ch, so at 800x600 they run from
			// x = 25 to 55 and from 745 to 775.
			pArr[0] = new Point(rectSafeExternalArea.X - ch / 2, Height / 2);
			pArr[1] = new Point(rectSafeExternalArea.X + ch / 2, Height / 2);
			linesArea.Add(pArr);
			pArr = null;

			pArr = new Point[2];
			pArr[0] = new Point(rectSafeExternalArea.Width + rectSafeExternalArea.X - ch / 2, Height / 2);
			pArr[1] = new Point(rectSafeExternalArea.Width + rectSafeExternalArea.X + ch / 2, Height / 2);
			linesArea.Add(pArr);
			pArr = null;

			// Adds two pairs of vertical guides inside the internal area, inset by 6.25% and 10%
			// of the width: at 800 wide with a 10% internal area they sit at x = 130 and 670, then
			// 160 and 640.
			if(Aspect == TypeVideoFormat.wide)
			{
				int gpercentage = (int)(Width * 6.25) / 100;
				pArr = new Point[2];
				pArr[0] = new Point(rectSafeInternalArea.X + gpercentage, rectSafeInternalArea.Y);
				pArr[1] = new Point(rectSafeInternalArea.X + gpercentage, rectSafeInternalArea.Y + rectSafeInternalArea.Height);
				linesArea.Add(pArr);
				pArr = null;

				pArr = new Point[2];
				pArr[0] = new Point(Width - gpercentage - rectSafeInternalArea.X, rectSafeInternalArea.Y);
				pArr[1] = new Point(Width - gpercentage - rectSafeInternalArea.X, rectSafeInternalArea.Y + rectSafeInternalArea.Height);
				linesArea.Add(pArr);
				pArr = null;

				gpercentage = (int)(Width * 10) / 100;
				pArr = new Point[2];
				pArr[0] = new Point(rectSafeInternalArea.X + gpercentage, rectSafeInternalArea.Y);
				pArr[1] = new Point(rectSafeInternalArea.X + gpercentage, rectSafeInternalArea.Y + rectSafeInternalArea.Height);
				linesArea.Add(pArr);
				pArr = null;

				pArr = new Point[2];
				pArr[0] = new Point(Width - gpercentage - rectSafeInternalArea.X, rectSafeInternalArea.Y);
				pArr[1] = new Point(Width - gpercentage - rectSafeInternalArea.X, rectSafeInternalArea.Y + rectSafeInternalArea.Height);
				linesArea.Add(pArr);
				pArr = null;
			}

			Invalidate();
		}
		#endregion

		#region Sorting
		/// <summary>
		/// Renumbers TabIndex from 1 and child index from 0: inactive boxes first, then active
		/// ones, each group by old TabIndex. Since OnPaint draws in child order and hit testing
		/// prefers the higher TabIndex, active boxes end up on top. Returns false if any child is
		/// not an EditorPictureBox; the cast throws while the first query is buffered, before
		/// anything is reordered.
		/// </summary>
		private bool SortEditorPictureBoxControls()
		{
			bool bRet = false;

			try
			{
				//mette prima tutti i control Not Active e poi gli Active
				IEnumerable<EditorPictureBox> query = from EditorPictureBox muc in this.Controls.Cast<EditorPictureBox>()
													  where !muc.IsActive
													  orderby muc.TabIndex
													  select muc;

				int iCount = 0;

				// orderby reads all children before the first item comes out, which is why
				// SetChildIndex may reorder Controls inside this loop.
				foreach(Control c in query)
				{
					c.TabIndex = iCount + 1;
					this.Controls.SetChildIndex(c, iCount);
					iCount++;
				}

				query = from EditorPictureBox muc in this.Controls.Cast<EditorPictureBox>()
						where muc.IsActive
						orderby muc.TabIndex
						select muc;

				foreach(Control c in query)
				{
					c.TabIndex = iCount + 1;
					this.Controls.SetChildIndex(c, iCount);
					iCount++;
				}
				query = null;

				bRet = true;
			}
#pragma warning disable 168
			catch(Exception ex)
#pragma warning restore 168
			{
				bRet = false;
			}

			return bRet;
		}

		/// <summary>
		/// Same scheme keyed on Enabled, for panels holding other control types: disabled first,
		/// then enabled.
		/// </summary>
		private bool SortControls()
		{
			bool bRet = false;

			try
			{
				IEnumerable<Control> query = from Control muc in this.Controls.Cast<Control>()
											 where !muc.Enabled
											 orderby muc.TabIndex
											 select muc;

				int iCount = 0;

				foreach(Control c in query)
				{
					c.TabIndex = iCount + 1;
					Controls.SetChildIndex(c, iCount);
					iCount++;
				}

				query = from Control muc in this.Controls.Cast<Control>()
						where muc.Enabled
						orderby muc.TabIndex
						select muc;

				foreach(Control c in query)
				{
					c.TabIndex = iCount + 1;
					Controls.SetChildIndex(c, iCount);
					iCount++;
				}
				query = null;
				
				bRet = true;
			}
#pragma warning disable 168
			catch(Exception ex)
#pragma warning restore 168
			{
				bRet = false;

			}

			return bRet;
		}
		#endregion

		#region Gets
		/// <summary>
		/// Hit-tests the pointer against the box's handles, then its crop edges, returning the
		/// cursor and storing the match in pic.Corner. Handles are tried top-left, bottom-right,
		/// middle-left, bottom-left, middle-right, top-center, bottom-center, top-right, and the
		/// first hit wins; each is skipped for the same DockAnchor values for which DrawControl
		/// omits it. Fixed boxes and misses get SizeAll, or Hand in Static mode.
		/// </summary>
		private Cursor GetCursor(EditorPictureBox pic, Point pLocation)
		{
			Cursor c = Cursors.Default;

			if(pic == null) return c;

			pic.Corner = ContentAlignment.MiddleCenter;

			bCropCorner = false;
			// Crop edges come from the crop rectangle, or from the box bounds when none is set.
			RectangleF uRect = pic.Crop;
			if(uRect.IsEmpty)
				uRect = new Rectangle(pic.Location.X, pic.Location.Y, pic.Width, pic.Height);

			if(pic.IsFixed)
			{
				if(Type == TypePreviewPanel.Editor)
					c = Cursors.SizeAll;
				else if(Type == TypePreviewPanel.Crop)
					c = Cursors.SizeAll;
				else if(Type == TypePreviewPanel.Static)
					c = Cursors.Hand;
				pic.Corner = ContentAlignment.MiddleCenter;
			}
			else
			{
				if(pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.MiddleLeft && pic.DockAnchor != ContentAlignments.BottomLeft && pic.DockAnchor != ContentAlignments.TopRight && pic.DockAnchor != ContentAlignments.TopCenter &&
					(pLocation.X <= pic.Location.X + iGap + _borderAnchor & pLocation.X >= pic.Location.X + iGap - _borderAnchor &&
					pLocation.Y <= pic.Location.Y + iGap + _borderAnchor & pLocation.Y >= pic.Location.Y + iGap - _borderAnchor))
				{
					c = Cursors.SizeNWSE;
					pic.Corner = ContentAlignment.TopLeft;
				}
				else if(pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.BottomLeft && pic.DockAnchor != ContentAlignments.MiddleRight && pic.DockAnchor != ContentAlignments.BottomCenter && pic.DockAnchor != ContentAlignments.TopRight &&
					(pLocation.X <= pic.Location.X + iGap + pic.Width - iGap * 2 + _borderAnchor & pLocation.X >= pic.Location.X + iGap + pic.Width - iGap * 2 - _borderAnchor &&
					pLocation.Y <= pic.Location.Y + iGap + pic.Height - iGap * 2 + _borderAnchor & pLocation.Y >= pic.Location.Y + iGap + pic.Height - iGap * 2 - _borderAnchor))
				{
					c = Cursors.SizeNWSE;
					pic.Corner = ContentAlignment.BottomRight;
				}
				else if(pic.DockAnchor != ContentAlignments.MiddleLeft && pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.BottomLeft &&
					(pLocation.X <= pic.Location.X + iGap + _borderAnchor & pLocation.X >= pic.Location.X + iGap - _borderAnchor &&
					pLocation.Y <= pic.Location.Y + iGap + (pic.Height - iGap * 2) / 2 + _borderAnchor & pLocation.Y >= pic.Location.Y + iGap + (pic.Height - iGap * 2) / 2 - _borderAnchor))
				{
					c = Cursors.SizeWE;
					pic.Corner = ContentAlignment.MiddleLeft;
				}
				else if(pic.DockAnchor != ContentAlignments.BottomLeft && pic.DockAnchor != ContentAlignments.MiddleLeft && pic.DockAnchor != ContentAlignments.BottomCenter && pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.BottomRight &&
					(pLocation.X <= pic.Location.X + iGap + _borderAnchor & pLocation.X >= pic.Location.X + iGap - _borderAnchor &&
					pLocation.Y <= pic.Location.Y + iGap + pic.Height - iGap * 2 + _borderAnchor & pLocation.Y >= pic.Location.Y + iGap + pic.Height - iGap * 2 - _borderAnchor))
				{
					c = Cursors.SizeNESW;
					pic.Corner = ContentAlignment.BottomLeft;
				}
				else if(pic.DockAnchor != ContentAlignments.MiddleRight && pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.TopRight &&
					(pLocation.X <= pic.Location.X + iGap + pic.Width - iGap * 2 + _borderAnchor & pLocation.X >= pic.Location.X + iGap + pic.Width - iGap * 2 - _borderAnchor &&
					pLocation.Y <= pic.Location.Y + iGap + (pic.Height - iGap * 2) / 2 + _borderAnchor & pLocation.Y >= pic.Location.Y + iGap + (pic.Height - iGap * 2) / 2 - _borderAnchor))
				{
					c = Cursors.SizeWE;
					pic.Corner = ContentAlignment.MiddleRight;
				}
				else if(pic.DockAnchor != ContentAlignments.TopCenter && pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.TopRight &&
					(pLocation.X <= pic.Location.X + iGap + (pic.Width - iGap * 2) / 2 + _borderAnchor & pLocation.X >= pic.Location.X + iGap + (pic.Width - iGap * 2) / 2 - _borderAnchor &&
					pLocation.Y <= pic.Location.Y + iGap + _borderAnchor & pLocation.Y >= pic.Location.Y + iGap - _borderAnchor))
				{
					c = Cursors.SizeNS;
					pic.Corner = ContentAlignment.TopCenter;
				}
				else if(pic.DockAnchor != ContentAlignments.BottomCenter && pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.BottomLeft &&
					(pLocation.X <= pic.Location.X + iGap + (pic.Width - iGap * 2) / 2 + _borderAnchor & pLocation.X >= pic.Location.X + iGap + (pic.Width - iGap * 2) / 2 - _borderAnchor &&
					pLocation.Y <= pic.Location.Y + iGap + pic.Height - iGap * 2 + _borderAnchor & pLocation.Y >= pic.Location.Y + iGap + pic.Height - iGap * 2 - _borderAnchor))
				{
					c = Cursors.SizeNS;
					pic.Corner = ContentAlignment.BottomCenter;
				}
				else if(pic.DockAnchor != ContentAlignments.TopRight && pic.DockAnchor != ContentAlignments.TopCenter && pic.DockAnchor != ContentAlignments.MiddleRight && pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.TopLeft &&
					(pLocation.X <= pic.Location.X + iGap + pic.Width - iGap * 2 + _borderAnchor & pLocation.X >= pic.Location.X + iGap + pic.Width - iGap * 2 - _borderAnchor &&
					pLocation.Y <= pic.Location.Y + iGap + _borderAnchor & pLocation.Y >= pic.Location.Y + iGap - _borderAnchor))
				{
					c = Cursors.SizeNESW;
					pic.Corner = ContentAlignment.TopRight;
				}
				else if(pic.DockAnchor != ContentAlignments.MiddleLeft && pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.BottomLeft &&
						(pLocation.X <= uRect.X + _borderAnchor & pLocation.X >= uRect.X - _borderAnchor))
				{
					// In Editor mode a crop edge still means move; only Crop mode turns it into a
					// crop handle.
					if(Type == TypePreviewPanel.Editor)
					{
						c = Cursors.SizeAll;
						pic.Corner = ContentAlignment.MiddleCenter;
					}
					else if(Type == TypePreviewPanel.Crop)
					{
						// crops index 0 is the left cursor; the count check falls back to SizeAll
						// when fewer cursors loaded.
						if(crops.Count > 0)
							c = crops[0];
						else
							c = Cursors.SizeAll;
						pic.Corner = ContentAlignment.MiddleLeft;
						bCropCorner = true;
					}
					else if(Type == TypePreviewPanel.Static)
					{
						c = Cursors.Hand;
						pic.Corner = ContentAlignment.MiddleCenter;
					}
				}
				else if(pic.DockAnchor != ContentAlignments.MiddleRight && pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.TopRight &&
						(pLocation.X <= uRect.X + uRect.Width + _borderAnchor & pLocation.X >= uRect.X + uRect.Width - _borderAnchor))
				{
					if(Type == TypePreviewPanel.Editor)
					{
						c = Cursors.SizeAll;
						pic.Corner = ContentAlignment.MiddleCenter;
					}
					else if(Type == TypePreviewPanel.Crop)
					{
						if(crops.Count > 2)
							c = crops[2];
						else
							c = Cursors.SizeAll;
						pic.Corner = ContentAlignment.MiddleRight;
						bCropCorner = true;
					}
					else if(Type == TypePreviewPanel.Static)
					{
						c = Cursors.Hand;
						pic.Corner = ContentAlignment.MiddleCenter;
					}
				}
				else if(pic.DockAnchor != ContentAlignments.TopCenter && pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.TopRight &&
						(pLocation.Y <= uRect.Y + _borderAnchor & pLocation.Y >= uRect.Y - _borderAnchor))
				{
					if(Type == TypePreviewPanel.Editor)
					{
						c = Cursors.SizeAll;
						pic.Corner = ContentAlignment.MiddleCenter;
					}
					else if(Type == TypePreviewPanel.Crop)
					{
						if(crops.Count > 1)
							c = crops[1];
						else
							c = Cursors.SizeAll;
						pic.Corner = ContentAlignment.TopCenter;
						bCropCorner = true;
					}
					else if(Type == TypePreviewPanel.Static)
					{
						c = Cursors.Hand;
						pic.Corner = ContentAlignment.MiddleCenter;
					}
				}
				else if(pic.DockAnchor != ContentAlignments.BottomCenter && pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.BottomLeft &&
						(pLocation.Y <= uRect.Y + uRect.Height + _borderAnchor & pLocation.Y >= uRect.Y + uRect.Height - _borderAnchor))
				{
					if(Type == TypePreviewPanel.Editor)
					{
						c = Cursors.SizeAll;
						pic.Corner = ContentAlignment.MiddleCenter;
					}
					else if(Type == TypePreviewPanel.Crop)
					{
						if(crops.Count > 3)
							c = crops[3];
						else
							c = Cursors.SizeAll;
						pic.Corner = ContentAlignment.BottomCenter;
						bCropCorner = true;
					}
					else if(Type == TypePreviewPanel.Static)
					{
						c = Cursors.Hand;
						pic.Corner = ContentAlignment.MiddleCenter;
					}
				}
				else
				{
					if(Type == TypePreviewPanel.Editor)
						c = Cursors.SizeAll;
					else if(Type == TypePreviewPanel.Crop)
						c = Cursors.SizeAll;
					else if(Type == TypePreviewPanel.Static)
						c = Cursors.Hand;

					pic.Corner = ContentAlignment.MiddleCenter;
				}
			}

			return c;
		}

		/// <summary>
		/// Returns a handle's point on the current, possibly mid-resize, rectangle; MiddleCenter
		/// and other values give the center. CurrentLocation (10,20) with CurrentSize 100x40 and
		/// BottomCenter gives (60,60).
		/// </summary>
		private Point GetPointCursor(EditorPictureBox pic, ContentAlignment corner)
		{
			Point pRet = new Point(0, 0);
			if(pic == null) return pRet;

			if(corner == ContentAlignment.TopLeft)
			{
				pRet = pic.CurrentLocation;
			}
			else if(corner == ContentAlignment.BottomRight)
			{
				pRet = new Point(pic.CurrentLocation.X + pic.CurrentSize.Width, pic.CurrentLocation.Y + pic.CurrentSize.Height);
			}
			else if(corner == ContentAlignment.MiddleLeft)
			{
				pRet = new Point(pic.CurrentLocation.X, pic.CurrentLocation.Y + pic.CurrentSize.Height / 2);
			}
			else if(corner == ContentAlignment.BottomLeft)
			{
				pRet = new Point(pic.CurrentLocation.X, pic.CurrentLocation.Y + pic.CurrentSize.Height);
			}
			else if(corner == ContentAlignment.MiddleRight)
			{
				pRet = new Point(pic.CurrentLocation.X + pic.CurrentSize.Width, pic.CurrentLocation.Y + pic.CurrentSize.Height / 2);
			}
			else if(corner == ContentAlignment.TopCenter)
			{
				pRet = new Point(pic.CurrentLocation.X + pic.CurrentSize.Width / 2, pic.CurrentLocation.Y);
			}
			else if(corner == ContentAlignment.BottomCenter)
			{
				pRet = new Point(pic.CurrentLocation.X + pic.CurrentSize.Width / 2, pic.CurrentLocation.Y + pic.CurrentSize.Height);
			}
			else if(corner == ContentAlignment.TopRight)
			{
				pRet = new Point(pic.CurrentLocation.X + pic.CurrentSize.Width, pic.CurrentLocation.Y);
			}
			else
			{
				pRet = new Point(pic.CurrentLocation.X + pic.CurrentSize.Width / 2, pic.CurrentLocation.Y + pic.CurrentSize.Height / 2);
			}

			return pRet;
		}

		/// <summary>
		/// Returns the child containing the point with the highest TabIndex; ties keep the earlier
		/// child. With filtering, disabled children are skipped unless AllowSelectDisabledControls
		/// is set, and masks and inactive boxes are skipped; other control types face only the
		/// enabled test.
		/// </summary>
		private Control GetTabIndexChildAtPoint(Point pLocation, bool bGetOnlyEnabledAndActive)
		{
			Control c = null;

			Type t = typeof(EditorPictureBox);

			foreach(Control cc in this.Controls)
			{
				if(cc == null) continue;

				if(bGetOnlyEnabledAndActive && !_allowSelectDisabledControls && !cc.Enabled) continue;

				if(t.IsAssignableFrom(cc.GetType()))
				{
					if(bGetOnlyEnabledAndActive && ((EditorPictureBox)cc).IsMask) continue;
					if(bGetOnlyEnabledAndActive && !((EditorPictureBox)cc).IsActive) continue;
				}

				if(!cc.Bounds.Contains(pLocation)) continue;

				if(c == null) c = cc;
				if(c.TabIndex < cc.TabIndex) c = cc;
			}

			return c;
		}

		private Control GetTabIndexChildAtPoint(Point pLocation)
		{
			return GetTabIndexChildAtPoint(pLocation,true);
		}
		#endregion

		#region Deselect SelectControl
		/// <summary>
		/// Applies one key to each box, first recursing into its nested Box list. Without Ctrl the
		/// keys move the box by the step. With Ctrl they resize it by aiming MoveResizeCropControl
		/// at the bottom-right corner shifted by the step, through MiddleRight for horizontal keys
		/// and BottomCenter for vertical ones; the Corner set here stays until the next hover.
		/// </summary>
		private void ControlKeyDown(List<EditorPictureBox> cc, KeyEventArgs e)
		{
			if(cc == null) return;
			foreach(EditorPictureBox pic in cc)
			{
				if(pic == null) continue;

				if(pic.Box != null) ControlKeyDown(pic.Box as List<EditorPictureBox>, e);

				//Move
				int iWidthPlus = _movingpixelsgap.Width > 0 ? _movingpixelsgap.Width : 1;
				int iHeightPlus = _movingpixelsgap.Height > 0 ? _movingpixelsgap.Height : 1;

				// If CurrentLocation equals Location, Ctrl+Right with step 1 on a 100-wide box at
				// x = 10 aims at x = 111 and ResizeControl sets the width to 101.
				Point pLocation = new Point(pic.Location.X + pic.Size.Width, pic.Location.Y + pic.Size.Height);

				if(e.KeyCode == Keys.Left)
				{
					if(!e.Control)
						pic.Location = new Point(pic.Location.X - iWidthPlus, pic.Location.Y);
					else
					{
						pic.Corner = ContentAlignment.MiddleRight;
						pLocation.X -= iWidthPlus;
						MoveResizeCropControl(pic, pLocation);
					}
				}
				else if(e.KeyCode == Keys.Right)
				{
					if(!e.Control)
						pic.Location = new Point(pic.Location.X + iWidthPlus, pic.Location.Y);
					else
					{
						pic.Corner = ContentAlignment.MiddleRight;
						pLocation.X += iWidthPlus;
						MoveResizeCropControl(pic, pLocation);
					}
				}
				else if(e.KeyCode == Keys.Up)
				{
					if(!e.Control)
						pic.Location = new Point(pic.Location.X, pic.Location.Y - iHeightPlus);
					else
					{
						pic.Corner = ContentAlignment.BottomCenter;
						// Ctrl+Up grows the height and Ctrl+Down shrinks it, the opposite of the
						// move direction.
						pLocation.Y += iHeightPlus;
						MoveResizeCropControl(pic, pLocation);
					}
				}
				else if(e.KeyCode == Keys.Down)
				{
					if(!e.Control)
						pic.Location = new Point(pic.Location.X, pic.Location.Y + iHeightPlus);
					else
					{
						pic.Corner = ContentAlignment.BottomCenter;
						pLocation.Y -= iHeightPlus;
						MoveResizeCropControl(pic, pLocation);
					}
				}
				else if(e.KeyCode == Keys.Home)
				{
					iWidthPlus *= 10;
					if(!e.Control)
						pic.Location = new Point(pic.Location.X - iWidthPlus, pic.Location.Y);
					else
					{
						pic.Corner = ContentAlignment.MiddleRight;
						pLocation.X -= iWidthPlus;
						MoveResizeCropControl(pic, pLocation);
					}
				}
				else if(e.KeyCode == Keys.End)
				{
					iWidthPlus *= 10;
					if(!e.Control)
						pic.Location = new Point(pic.Location.X + iWidthPlus, pic.Location.Y);
					else
					{
						pic.Corner = ContentAlignment.MiddleRight;
						pLocation.X += iWidthPlus;
						MoveResizeCropControl(pic, pLocation);
					}
				}
				else if(e.KeyCode == Keys.PageUp)
				{
					iHeightPlus *= 10;
					if(!e.Control)
						pic.Location = new Point(pic.Location.X, pic.Location.Y - iHeightPlus);
					else
					{
						pic.Corner = ContentAlignment.BottomCenter;
						pLocation.Y += iHeightPlus;
						MoveResizeCropControl(pic, pLocation);
					}
				}
				else if(e.KeyCode == Keys.PageDown)
				{
					iHeightPlus *= 10;
					if(!e.Control)
						pic.Location = new Point(pic.Location.X, pic.Location.Y + iHeightPlus);
					else
					{
						pic.Corner = ContentAlignment.BottomCenter;
						pLocation.Y -= iHeightPlus;
						MoveResizeCropControl(pic, pLocation);
					}
				}
			}
		}

		/// <summary>
		/// Removes one box and raises the selection event at once; the band calls this per box, so
		/// one band drag can raise many events.
		/// </summary>
		private void DeSelectPictureBox(ref EditorPictureBox p)
		{
			if(p == null) return;
			if(currentControls == null) return;

			if(!currentControls.Contains(p)) return;

			currentControls.Remove(p);

			if(OnControlSelectedChanged != null)
				OnControlSelectedChanged(currentControls);
		}

		/// <summary>
		/// Adds a box once: null and boxes already selected are ignored, and the event is raised
		/// only when bFiresEvent is set.
		/// </summary>
		private void SelectPictureBox(ref EditorPictureBox p, bool bFiresEvent)
		{
			if(p == null) return;
			if(currentControls == null) return;
			if(currentControls.Contains(p)) return;

			currentControls.Add(p);

			if(bFiresEvent)
			{
				if(OnControlSelectedChanged != null)
					OnControlSelectedChanged(currentControls);
			}
		}
		
		/// <summary>
		/// Makes the selection match what the band fully contains. The first loop drops selected
		/// boxes outside it, advancing the index only when a box stays because removal shifts the
		/// list. The second adds every enabled, active, non-mask box inside it; partial overlap
		/// does not select.
		/// </summary>
		private void CheckSelectControls()
		{
			if(pntStartSelection.IsEmpty) return;
			if(rectSelection.IsEmpty) return;

			int iCount = 0;
			while(iCount < currentControls.Count)
			{
				EditorPictureBox uPic = currentControls[iCount];
				if(rectSelection.Contains(uPic.Bounds))
				{
					iCount++;
				}
				else
				{
					DeSelectPictureBox(ref uPic);
				}
			}

			for(int i = 0; i < Controls.Count; i++)
			{
				EditorPictureBox pp = Controls[i] as EditorPictureBox;
				if(pp == null) continue;
				if(pp.IsMask) continue;
				if(!pp.Enabled) continue;
				if(!pp.IsActive) continue;

				if(rectSelection.Contains(pp.Bounds))
				{
					SelectPictureBox(ref pp, true);
				}
			}
		}

		private void ResetSelectionRectangle()
		{
			rectSelection = Rectangle.Empty;
			pntStartSelection = Point.Empty;
			Invalidate();
		}

		/// <summary>
		/// Normalizes start and pointer into a rectangle of non-negative size so drags up or left
		/// work: start (50,40) and pointer (20,60) give X 20, Y 40, width 30, height 20.
		/// </summary>
		private void CalcSelectionRectangle(Point eLocation)
		{
			if(pntStartSelection.IsEmpty) return;

			Point topLeft;
			topLeft = new Point();
			Point bottomRight;
			bottomRight = new Point();

			if(eLocation.X < pntStartSelection.X)
			{
				topLeft.X = eLocation.X;
				bottomRight.X = pntStartSelection.X;
			}
			else
			{
				topLeft.X = pntStartSelection.X;
				bottomRight.X = eLocation.X;
			}

			if(eLocation.Y < pntStartSelection.Y)
			{
				topLeft.Y = eLocation.Y;
				bottomRight.Y = pntStartSelection.Y;
			}
			else
			{
				topLeft.Y = pntStartSelection.Y;
				bottomRight.Y = eLocation.Y;
			}
			rectSelection = new Rectangle(topLeft, new Size(bottomRight.X - topLeft.X, bottomRight.Y - topLeft.Y));
			
			Invalidate();
		}

		/// <summary>
		/// Drags the selection as a group. The first loop takes the first box in list order whose
		/// Corner is a handle and records that handle and the offset from its handle point to the
		/// pointer. In the second, each box with a different Corner gets that handle for the call
		/// and a target moved by the same delta, and its own Corner is put back afterwards. With no
		/// handle anywhere, every box moves to pointer plus its Offset.
		/// </summary>
		private void MoveControls(List<EditorPictureBox> cc, Point eLocation)
		{
			if(cc == null) return;

			ContentAlignment cCornerFromFirst = ContentAlignment.MiddleCenter;
			Point pOffsetFromFirst = new Point(0, 0);

			foreach(EditorPictureBox pic in cc)
			{
				if(pic == null) continue;

				if(pic.Box != null)
				{
					List<EditorPictureBox> l = pic.Box as List<EditorPictureBox>;
					if(l != null)
						MoveControls(l, eLocation);
					l = null;
				}

				// 0 is not a ContentAlignment member and is treated as MiddleCenter, meaning move.
				if(pic.Corner == 0) pic.Corner = ContentAlignment.MiddleCenter;

				if(pic.Corner == ContentAlignment.MiddleCenter)
				{
					continue;
				}

				cCornerFromFirst = pic.Corner;
				Point p = GetPointCursor(pic, pic.Corner);
				pOffsetFromFirst = new Point(p.X - eLocation.X, p.Y - eLocation.Y);

				break;
			}


			foreach(EditorPictureBox pic in cc)
			{
				if(pic == null) continue;
				if(pic.Box != null)
				{
					List<EditorPictureBox> l = pic.Box as List<EditorPictureBox>;
					if(l != null)
						MoveControls(l, eLocation);
					l = null;
				}

				Point pLocation = eLocation;

				ContentAlignment cOldCorner = pic.Corner;

				if(pic.Corner != cCornerFromFirst)
				{
					pic.Corner = cCornerFromFirst;

					Point p = GetPointCursor(pic, cCornerFromFirst);
					pLocation = new Point(p.X - pOffsetFromFirst.X, p.Y - pOffsetFromFirst.Y);
				}

				MoveResizeCropControl(pic, pLocation);

				if(pic.Corner != cOldCorner)
				{
					pic.Corner = cOldCorner;
				}

			}
			Invalidate();
		}

		/// <summary>
		/// MiddleCenter moves the box to pointer plus Offset, though only when Anchor is None, yet
		/// bIsMoving is set either way; any other corner crops when bCropCorner is set and resizes
		/// otherwise. Nested Box children receive the same pointer.
		/// </summary>
		private void MoveResizeCropControl(EditorPictureBox pic, Point eLocation)
		{
			if(pic == null) return;

			if(pic.Corner == ContentAlignment.MiddleCenter)
			{
				bIsMoving = true;
				if(pic.Anchor == AnchorStyles.None)
					pic.Location = new Point(eLocation.X + pic.Offset.X, eLocation.Y + pic.Offset.Y);
			}
			else
			{
				if(bCropCorner)
				{
					CropControl(pic, eLocation);
				}
				else
				{
					ResizeControl(pic, eLocation);
				}
			}

			if(pic.Box != null)
			{
				List<EditorPictureBox> cc = pic.Box as List<EditorPictureBox>;
				if(cc != null)
				{
					foreach(EditorPictureBox picc in cc)
					{
						if(picc == null) continue;
						MoveResizeCropControl(picc, eLocation);
					}
				}
				cc = null;
			}
		}

		/// <summary>
		/// Computes a new CurrentSize and CurrentLocation from the dragged handle, leaving Size and
		/// Location untouched until AutoSet. A kept ratio uses the committed Size: a 200x100 box
		/// dragged at MiddleRight to width 300 gets height round(300 / 200 * 100) = 150.
		/// </summary>
		private void ResizeControl(EditorPictureBox pic, Point eLocation)
		{
			if(pic == null) return;
			if(pic.IsFixed) return;

			bool bKeep = pic.KeepAspectRatio;
			ContentAlignments cTmp = pic.DockAnchor;
			ContentAlignment cTmpCorner = pic.Corner;

			bIsResizing = true;

			// With an Auto anchor the modifiers decide: Shift turns ratio keeping on, Ctrl+Shift
			// forces it off even when KeepAspectRatio is set, and Alt+Shift or Ctrl+Shift pass
			// MiddleCenter to GetPositionX and GetPositionY.
			if(cTmp == ContentAlignments.Auto)
			{
				if(!bKeep) bKeep = bShiftPressed | bAltPressed & bShiftPressed;
				if(bKeep) bKeep = !(bControlPressed & bShiftPressed);
				if(bAltPressed & bShiftPressed | bControlPressed & bShiftPressed) cTmp = ContentAlignments.MiddleCenter;
			}

			Size sTmpSize = pic.CurrentSize;
			Point pTmpLocation = pic.CurrentLocation;

			if(cTmpCorner == ContentAlignment.TopLeft)
			{
				// Left and top handles grow as the pointer passes the current edge: a pointer 10
				// pixels left of CurrentLocation.X widens the box by 10.
				sTmpSize.Width = (pTmpLocation.X - eLocation.X) + sTmpSize.Width;
				if(bKeep) sTmpSize.Height = (int)Math.Round(sTmpSize.Width * 1.0 / pic.Size.Width * pic.Size.Height);
				else sTmpSize.Height = (pTmpLocation.Y - eLocation.Y) + sTmpSize.Height;
				int x = pic.GetPositionX(pic.Location.X, sTmpSize.Width, cTmp);
				int y = pic.GetPositionY(pic.Location.Y, sTmpSize.Height, cTmp);
				pTmpLocation = new Point(x, y);
			}
			else if(cTmpCorner == ContentAlignment.TopCenter)
			{
				sTmpSize.Height = (pTmpLocation.Y - eLocation.Y) + sTmpSize.Height;
				if(bKeep) sTmpSize.Width = (int)Math.Round(sTmpSize.Height * 1.0 / pic.Size.Height * pic.Size.Width);

				int y = pic.GetPositionY(pic.Location.Y, sTmpSize.Height, cTmp);
				int x = pTmpLocation.X;
				if(bKeep) x = pic.GetPositionX(pic.Location.X, sTmpSize.Width, cTmp);
				pTmpLocation = new Point(x, y);
			}
			else if(cTmpCorner == ContentAlignment.TopRight)
			{
				sTmpSize.Width = eLocation.X - pTmpLocation.X;
				if(bKeep) sTmpSize.Height = (int)Math.Round(sTmpSize.Width * 1.0 / pic.Size.Width * pic.Size.Height);
				else sTmpSize.Height = (pTmpLocation.Y - eLocation.Y) + sTmpSize.Height;
				int x = pic.GetPositionX(pic.Location.X, sTmpSize.Width, cTmp);
				int y = pic.GetPositionY(pic.Location.Y, sTmpSize.Height, cTmp);
				pTmpLocation = new Point(x, y);
			}
			else if(cTmpCorner == ContentAlignment.MiddleLeft)
			{
				sTmpSize.Width = (pTmpLocation.X - eLocation.X) + sTmpSize.Width;
				if(bKeep) sTmpSize.Height = (int)Math.Round(sTmpSize.Width * 1.0 / pic.Size.Width * pic.Size.Height);
				int x = pic.GetPositionX(pic.Location.X, sTmpSize.Width, cTmp);
				int y = pTmpLocation.Y;
				if(bKeep)y = pic.GetPositionY(pic.Location.Y, sTmpSize.Height, cTmp);
				pTmpLocation = new Point(x, y);
			}
			else if(cTmpCorner == ContentAlignment.MiddleRight)
			{
				sTmpSize.Width = (eLocation.X - pTmpLocation.X);
				if(bKeep) sTmpSize.Height = (int)Math.Round(sTmpSize.Width * 1.0 / pic.Size.Width * pic.Size.Height);
				int x = pic.GetPositionX(pic.Location.X, sTmpSize.Width, cTmp);
				int y = pTmpLocation.Y;
				if(bKeep) y = pic.GetPositionY(pic.Location.Y, sTmpSize.Height, cTmp);
				pTmpLocation = new Point(x, y);
			}
			else if(cTmpCorner == ContentAlignment.BottomLeft)
			{
				sTmpSize.Width = (pTmpLocation.X - eLocation.X) + sTmpSize.Width;
				if(bKeep) sTmpSize.Height = (int)Math.Round(sTmpSize.Width * 1.0 / pic.Size.Width * pic.Size.Height);
				else sTmpSize.Height = (eLocation.Y - pTmpLocation.Y);
				int x = pic.GetPositionX(pic.Location.X, sTmpSize.Width, cTmp);
				int y = pic.GetPositionY(pic.Location.Y, sTmpSize.Height, cTmp);
				pTmpLocation = new Point(x, y);
			}
			else if(cTmpCorner == ContentAlignment.BottomCenter)
			{
				sTmpSize.Height = (eLocation.Y - pTmpLocation.Y);
				if(bKeep) sTmpSize.Width = (int)Math.Round(sTmpSize.Height * 1.0 / pic.Size.Height * pic.Size.Width);
				int y = pic.GetPositionY(pic.Location.Y, sTmpSize.Height, cTmp);
				int x = pTmpLocation.X;
				if(bKeep)x = pic.GetPositionX(pic.Location.X, sTmpSize.Width, cTmp);
				pTmpLocation = new Point(x, y);
			}
			else if(cTmpCorner == ContentAlignment.BottomRight)
			{
				sTmpSize.Width = (eLocation.X - pTmpLocation.X);
				if(bKeep) sTmpSize.Height = (int)Math.Round(sTmpSize.Width * 1.0 / pic.Size.Width * pic.Size.Height);
				else sTmpSize.Height = (eLocation.Y - pTmpLocation.Y);
				int x = pic.GetPositionX(pic.Location.X, sTmpSize.Width, cTmp);
				int y = pic.GetPositionY(pic.Location.Y, sTmpSize.Height, cTmp);
				pTmpLocation = new Point(x, y);
			}

			pic.CurrentSize = sTmpSize;
			pic.CurrentLocation = pTmpLocation;
		}

		/// <summary>
		/// Updates pic.Crop from the dragged crop edge, starting from the box's current rectangle
		/// when no crop is set. A step that would leave less than pointMaximumCrop in that
		/// dimension is refused and clears bIsCropping. With Shift, top and left edges shrink twice
		/// the move so the far side follows, and right and bottom edges shift the origin by half
		/// the change.
		/// </summary>
		private void CropControl(EditorPictureBox pic, Point eLocation)
		{
			if(pic == null) return;
			if(pic.IsFixed) return;

			ContentAlignments cTmp = pic.DockAnchor;
			ContentAlignment cTmpCorner = pic.Corner;

			Size sTmpSize = pic.CurrentSize;
			Point pTmpLocation = pic.CurrentLocation;
			PointF pointMaximumCrop = new PointF((float)(sTmpSize.Width - sTmpSize.Width*cropMaximumPercentage/100) , (float)(sTmpSize.Height - sTmpSize.Height*cropMaximumPercentage/100));

			RectangleF rectCurrentCrop = pic.Crop;
			if(rectCurrentCrop.IsEmpty)
				rectCurrentCrop = new Rectangle(pTmpLocation.X, pTmpLocation.Y, sTmpSize.Width, sTmpSize.Height);

			bIsCropping = true;

			float rectX = rectCurrentCrop.X;
			float rectY = rectCurrentCrop.Y;
			float rectWidth = rectCurrentCrop.Width;
			float rectHeight = rectCurrentCrop.Height;

			if(cTmpCorner == ContentAlignment.TopCenter)
			{
				int yNew = eLocation.Y;
				if(yNew <= pTmpLocation.Y) yNew = pTmpLocation.Y;
				if(yNew >= pTmpLocation.Y + sTmpSize.Height) yNew = sTmpSize.Height;

				rectY = yNew;

				if(rectHeight - (eLocation.Y - rectCurrentCrop.Y) < pointMaximumCrop.Y)
				{
					bIsCropping = false;
					return;
				}

				rectHeight -= bShiftPressed ? (yNew - rectCurrentCrop.Y) * 2 : (yNew - rectCurrentCrop.Y);
			}
			else if(cTmpCorner == ContentAlignment.MiddleLeft)
			{
				// With crop and box both at X 100 and width 200, a pointer at 130 gives X 130 and
				// width 170, or 140 with Shift.
				int xNew = eLocation.X;
				if(xNew <= pTmpLocation.X) xNew = pTmpLocation.X;
				if(xNew >= pTmpLocation.X + sTmpSize.Width) xNew = sTmpSize.Width;

				rectX = xNew;

				if(rectWidth - (eLocation.X - rectCurrentCrop.X) < pointMaximumCrop.X)
				{
					bIsCropping = false;
					return;
				}

				rectWidth -= bShiftPressed ? (xNew - rectCurrentCrop.X) * 2 : (xNew - rectCurrentCrop.X);
			}
			else if(cTmpCorner == ContentAlignment.MiddleRight)
			{
				rectWidth = rectCurrentCrop.Width + (eLocation.X - (rectCurrentCrop.X + rectCurrentCrop.Width));

				if(rectWidth >= (pTmpLocation.X + sTmpSize.Width)) rectWidth = pTmpLocation.X + sTmpSize.Width;
				if(rectWidth <= 0) rectWidth = 0;

				if(rectWidth < pointMaximumCrop.X)
				{
					bIsCropping = false;
					return;
				}

				rectX = bShiftPressed ? rectX + (rectCurrentCrop.Width - rectWidth) / 2 : rectX;
			}
			else if(cTmpCorner == ContentAlignment.BottomCenter)
			{
				rectHeight = rectCurrentCrop.Height + (eLocation.Y - (rectCurrentCrop.Y + rectCurrentCrop.Height));
				if(rectHeight >= (pTmpLocation.Y + sTmpSize.Height)) rectHeight = pTmpLocation.Y + sTmpSize.Height;
				if(rectHeight <= 0) rectHeight = 0;

				if(rectHeight < pointMaximumCrop.Y)
				{
					bIsCropping = false;
					return;
				}

				rectY = bShiftPressed ? rectY + (rectCurrentCrop.Height - rectHeight) / 2 : rectY;
			}

			rectCurrentCrop = new RectangleF(rectX, rectY, rectWidth, rectHeight);
			pic.Crop = rectCurrentCrop;
		}

		/// <summary>
		/// Stores each box's offset from the press point, recursing into nested Box lists, and
		/// calls AutoGet on each before any drag step runs.
		/// </summary>
		private void SetOffset(List<EditorPictureBox> cc, Point eLocation)
		{
			if(cc == null) return;
			foreach(EditorPictureBox pic in cc)
			{
				if(pic == null) continue;
				pic.Offset = new Point(pic.Location.X - eLocation.X, pic.Location.Y - eLocation.Y);
				pic.AutoGet();
				if(pic.Box != null)
				{
					List<EditorPictureBox> l = pic.Box as List<EditorPictureBox>;
					if(l != null)
						SetOffset(l, eLocation);
					l = null;
				}
			}
		}
		#endregion

		#region MoveControl
		/// <summary>
		/// Moves a box and shifts its nested Box children by the same delta, recursively: a box
		/// moved from (50,50) to (70,40) takes a child at (60,60) to (80,50).
		/// </summary>
		private void MoveEditorPictureBox(EditorPictureBox pic, Point newPosition)
		{
			if(pic == null) return;

			if(pic.Box != null)
			{
				Point movePoint = new Point(pic.Location.X - newPosition.X, pic.Location.Y - newPosition.Y);

				List<EditorPictureBox> cc = pic.Box as List<EditorPictureBox>;
				if(cc != null)
				{
					for(int i = 0; i < cc.Count; i++)
					{
						EditorPictureBox picc = cc[i];
						if(picc == null) continue;

						MoveEditorPictureBox(picc, new Point(picc.Location.X - movePoint.X, picc.Location.Y - movePoint.Y));
						picc = null;
					}
				}
				cc = null;
			}

			pic.Location = newPosition;
		}

		/// <summary>
		/// Steps the top edge outward one guide per call, leaving a box that already sticks out
		/// above the panel alone. At 800x600 repeated calls take y from 120 to 60, then 30, then 0.
		/// </summary>
		private void MoveTop(EditorPictureBox pic)
		{
			if(pic == null) return;

			if(pic.Location.Y < 0) return;

			if(pic.Location.Y > rectSafeInternalArea.Y)
			{
				MoveEditorPictureBox(pic, new Point(pic.Location.X, rectSafeInternalArea.Y));
			}
			else if(pic.Location.Y > rectSafeExternalArea.Y)
			{
				MoveEditorPictureBox(pic, new Point(pic.Location.X, rectSafeExternalArea.Y));
			}
			else
			{
				MoveEditorPictureBox(pic, new Point(pic.Location.X, 0));
			}
		}

		/// <summary>
		/// Mirror of MoveTop for the bottom edge: at height 600 a 50-high box goes to y 490, then
		/// 520, then 550. A box already reaching past the bottom is left alone.
		/// </summary>
		private void MoveBottom(EditorPictureBox pic)
		{
			if(pic == null) return;

			int iTotalY = pic.Location.Y + pic.Height;
			if(iTotalY > Height) return;

			if(iTotalY < rectSafeInternalArea.Y + rectSafeInternalArea.Height)
			{
				MoveEditorPictureBox(pic, new Point(pic.Location.X, rectSafeInternalArea.Y + rectSafeInternalArea.Height - pic.Height));
			}
			else if(iTotalY < rectSafeExternalArea.Y + rectSafeExternalArea.Height)
			{
				MoveEditorPictureBox(pic, new Point(pic.Location.X, rectSafeExternalArea.Y + rectSafeExternalArea.Height - pic.Height));
			}
			else
			{
				MoveEditorPictureBox(pic, new Point(pic.Location.X, Height - pic.Height));
			}
		}

		/// <summary>
		/// Same stepping as MoveTop along the left edge.
		/// </summary>
		private void MoveLeft(EditorPictureBox pic)
		{
			if(pic == null) return;

			if(pic.Location.X < 0) return;

			if(pic.Location.X > rectSafeInternalArea.X)
			{
				MoveEditorPictureBox(pic, new Point(rectSafeInternalArea.X, pic.Location.Y));
			}
			else if(pic.Location.X > rectSafeExternalArea.X)
			{
				MoveEditorPictureBox(pic, new Point(rectSafeExternalArea.X, pic.Location.Y));
			}
			else
			{
				MoveEditorPictureBox(pic, new Point(0, pic.Location.Y));
			}
		}

		/// <summary>
		/// Same stepping as MoveBottom along the right edge.
		/// </summary>
		private void MoveRight(EditorPictureBox pic)
		{
			if(pic == null) return;

			int iTotalX = pic.Location.X + pic.Width;
			if(iTotalX > Width) return;

			if(iTotalX < rectSafeInternalArea.X + rectSafeInternalArea.Width)
			{
				MoveEditorPictureBox(pic, new Point(rectSafeInternalArea.X + rectSafeInternalArea.Width - pic.Width, pic.Location.Y));
			}
			else if(iTotalX < rectSafeExternalArea.X + rectSafeExternalArea.Width)
			{
				MoveEditorPictureBox(pic, new Point(rectSafeExternalArea.X + rectSafeExternalArea.Width - pic.Width, pic.Location.Y));
			}
			else
			{
				MoveEditorPictureBox(pic, new Point(Width - pic.Width, pic.Location.Y));
			}
		}

		/// <summary>
		/// Integer halves: a 51-high box in a 600-high panel goes to 300 - 25 = 275.
		/// </summary>
		private void MoveVerticalCenter(EditorPictureBox pic)
		{
			if(pic == null) return;
			MoveEditorPictureBox(pic, new Point(pic.Location.X, Height / 2 - pic.Height / 2));
		}

		private void MoveHorizontalCenter(EditorPictureBox pic)
		{
			if(pic == null) return;
			MoveEditorPictureBox(pic, new Point(Width / 2 - pic.Width / 2, pic.Location.Y));
		}
		#endregion

		#region Init color e control
		/// <summary>
		/// Reads the four drawing colors and the Font from the current global palette; with no
		/// palette the old colors stay.
		/// </summary>
		private void InitColors()
		{
			IPalette p = KryptonManager.CurrentGlobalPalette;
			if(p == null) return;

			cAlternate = p.GetBackColor1(PaletteBackStyle.HeaderAPI, PaletteState.Normal);
			cControlSelected = p.ColorTable.ButtonCheckedGradientBegin;

			cNormal = p.GetBackColor1(PaletteBackStyle.HeaderAPI2, PaletteState.Normal);
			cDrawLine = p.GetContentShortTextColor1(PaletteContentStyle.ButtonCommand, PaletteState.Normal);

			Font = p.GetContentShortTextFont(PaletteContentStyle.ButtonCommand, PaletteState.Normal);

			p = null;

			Invalidate();
		}

		#endregion

		/// <summary>
		/// Loads the crop cursors in left, up, right, down order, which the crops indexes 0 to 3 in
		/// GetCursor rely on.
		/// </summary>
		private void InitCursors()
		{
			crops = new List<Cursor>();

			Cursor c = null;

			c = LoadCursor(EditorCursors.CropLeft);
			if(c != null) crops.Add(c);

			c = LoadCursor(EditorCursors.CropUp);
			if(c != null) crops.Add(c);

			c = LoadCursor(EditorCursors.CropRight);
			if(c != null) crops.Add(c);

			c = LoadCursor(EditorCursors.CropDown);
			if(c != null) crops.Add(c);

			c = null;
		}

		/// <summary>
		/// Writes the cursor bytes to a temporary file, passes that path to API.LoadCursorFromFile
		/// and wraps the result in a Cursor. Any failure yields null, and the temporary file is
		/// deleted afterwards, with errors ignored.
		/// </summary>
		private Cursor LoadCursor(byte[] cursor)
		{
			Cursor c = null;

			string tempFile = string.Empty;
			try
			{
				tempFile = TempManagerSingleton.Instance.GetTempFileName();
				if(string.IsNullOrEmpty(tempFile)) return c;

				using(FileStream fs = new FileStream(tempFile, System.IO.FileMode.Create))
				{
					using(MemoryStream ms = new MemoryStream(cursor))
					{
						byte[] b = new byte[8192];
						int len;
						while((len = ms.Read(b, 0, b.Length)) > 0)
						{
							fs.Write(b, 0, len);
						}
						ms.Close();
					}
					fs.Close();
				}

				c = new Cursor(TelneRel.API.API.LoadCursorFromFile(tempFile));
			}
			catch
			{
				c = null;
			}

			try
			{
				if(!string.IsNullOrEmpty(tempFile))
					File.Delete(tempFile);
			}
			catch{}

			return c;
		}

		#region Draws
		/// <summary>
		/// Matrix33 scales alpha, so 0.5 draws the image at half opacity into the box's
		/// CurrentLocation and CurrentSize.
		/// </summary>
		private void DrawTransparentImage(Graphics g, Control c, Rectangle rect, float fAlpha)
		{
			if(c == null) return;
			EditorPictureBox pic = c as EditorPictureBox;
			if(pic == null) return;
			if(pic.Image == null) return;

			ColorMatrix cm = new ColorMatrix();
			cm.Matrix33 = fAlpha;

			using(ImageAttributes ia = new ImageAttributes())
			{
				ia.SetColorMatrix(cm);
				g.DrawImage(pic.Image,
					new Rectangle(pic.CurrentLocation, pic.CurrentSize),
					0, 0, pic.Image.Width, pic.Image.Height, GraphicsUnit.Pixel, ia);
			}

			cm = null;
			pic = null;
		}

		/// <summary>
		/// In Crop mode, draws the whole image at fAlpha, redraws it at full opacity clipped to the
		/// crop, then draws the four crop lines across the whole box. With no crop, or one equal to
		/// the box, the image is drawn once. Exceptions are swallowed so OnPaint goes on with the
		/// other boxes.
		/// </summary>
		private void DrawCropImage(Graphics g, EditorPictureBox pic, Rectangle rectArea, float fAlpha, DashStyle dStyle, Color cPen)
		{
			if(g == null) return;
			if(pic == null) return;
			if(pic.Image == null) return;

			if(Type != TypePreviewPanel.Crop) return;

			try
			{
				RectangleF r = pic.Crop;
				if(r.IsEmpty || rectArea.Equals(r))
				{
					g.DrawImage(pic.Image, rectArea);
				}
				else
				{
					ColorMatrix cm = new ColorMatrix();
					cm.Matrix33 = fAlpha;

					using(ImageAttributes ia = new ImageAttributes())
					{
						ia.SetColorMatrix(cm);
						g.DrawImage(pic.Image,
							rectArea,
							0, 0, pic.Image.Width, pic.Image.Height, GraphicsUnit.Pixel, ia);
					}
					cm = null;


					g.Clip = new Region(r);

					g.DrawImage(pic.Image,
							rectArea,
							0, 0, pic.Image.Width, pic.Image.Height, GraphicsUnit.Pixel);

					// The clip is reset before the lines so they run across the whole box, not
					// only the crop.
					g.ResetClip();
					using(Pen p = new Pen(cPen, 1f))
					{
						p.DashStyle = dStyle;
						g.DrawLine(p, new PointF(r.X, rectArea.Y), new PointF(r.X, rectArea.Y + rectArea.Height));
						g.DrawLine(p, new PointF(rectArea.X, r.Y), new PointF(rectArea.X + rectArea.Width, r.Y));

						g.DrawLine(p, new PointF(r.X + r.Width, rectArea.Y), new PointF(r.X + r.Width, rectArea.Y + rectArea.Height));
						g.DrawLine(p, new PointF(rectArea.X, r.Y + r.Height), new PointF(rectArea.X + rectArea.Width, r.Y + r.Height));
					}
				}

			}
#pragma warning disable 168
			catch(Exception ex)
#pragma warning restore 168
			{
			}
		}

		private void DrawAplhaBlendImage(Graphics g, EditorPictureBox pic, Rectangle rect)
		{
			if(pic == null) return;
			if(pic.Image == null) return;

			// Keeps RGB, halves alpha and adds 0.6 to each color channel in the translation row,
			// giving a pale, half-transparent image.
			float[][] k = new float[][] { 
				new float[] {1f, 0, 0, 0, 0}, 
				new float[] {0, 1f, 0, 0, 0}, 
				new float[] {0, 0, 1f, 0, 0}, 
				new float[] {0, 0, 0, 0.5f, 0}, 
				new float[] {0.6f, 0.6f, 0.6f, 0, 1f} 
				};

			ColorMatrix cm = new ColorMatrix(k);

			using(ImageAttributes ia = new ImageAttributes())
			{
				ia.SetColorMatrix(cm);
				g.DrawImage(pic.Image,
					rect,
					0, 0, pic.Image.Width, pic.Image.Height, GraphicsUnit.Pixel, ia);
			}
			cm = null;
		}

		private void DrawImage(Graphics g, EditorPictureBox pic, Rectangle rectArea, DashStyle dStyle, Color cPen)
		{
			if(pic == null) return;
			if(pic.Image == null) return;

			// Masks and inactive boxes are drawn pale, in every mode.
			if(!pic.IsActive | pic.IsMask)
			{
				DrawAplhaBlendImage(g, pic, rectArea);
			}
			else
			{
				if(Type == TypePreviewPanel.Crop)
					DrawCropImage(g, pic, rectArea, 0.5f, dStyle, cPen);
				else
					g.DrawImage(pic.Image, rectArea);
			}
		}

		private void DrawToolTip(Graphics g, EditorPictureBox pic)
		{
			if(pic == null) return;
			if(cMouseHover == null) return;
			if(!cMouseHover.Equals(pic)) return;

			// At least 75 pixels or 7 per character, so a 20-character description gets 140; the
			// height is fixed at 16.
			int iWidth = 75;
			if(pic.Description!=null && pic.Description!=string.Empty)
				iWidth = Math.Max(75,pic.Description.Length * 7);

			Rectangle r = new Rectangle(mPosition.X, mPosition.Y, iWidth, 16);
			pic.DrawDescription(g, r);
		}

		private void DrawTimeline(Graphics g,Rectangle rect, EditorPictureBox pic, Color cTimelinePen)
		{

			if(pic == null) return;
			pic.DrawTimeline(g, rect, cTimelinePen);
		}

		/// <summary>
		/// Disegna un rettangolo colorato
		/// </summary>
		/// <param name="g"></param>
		/// <param name="rect"></param>
		/// <param name="cPen"></param>
		/// <param name="bFirst">Se è la prima linea, mi indica anche di fare il BrushSolid dello sfondo</param>
		private void DrawRectangle(Graphics g, Rectangle rect, Color cPen, bool bFirst)
		{
			if(g == null) return;
			if(rect.IsEmpty) return;

			// Handles of the first selected box are filled with cDrawLine and outlined in the pen
			// color; others are filled solid with it.
			if(bFirst)
			{
				using(SolidBrush sb = new SolidBrush(cDrawLine))
				{
					g.FillRectangle(sb, rect);
				}

				using(Pen p = new Pen(cPen))
				{
					g.DrawRectangle(p, rect);
				}
			}
			else
			{
				using(SolidBrush sb = new SolidBrush(cPen))
				{
					g.FillRectangle(sb, rect);
				}
			}
		}



		/// <summary>
		/// Draws one box: image, outline, the eight handle squares for a selected, enabled, active,
		/// non-fixed box in Editor or Crop mode, then its tooltip. Masks get only the image. In
		/// Static mode the outline is 2.5 wide and Lime while playing, with a timeline strip along
		/// the bottom 5 pixels, Violet when locked, and 2.5 wide when selected.
		/// </summary>
		private void DrawControl(Graphics g, Control c, DashStyle dStyle, Color cPen, bool bSelected,bool bDrawToolTip, bool bFirst)
		{
			if(g == null) return;
			if(c == null) return;
			EditorPictureBox pic = c as EditorPictureBox;
			if(pic == null) return;

			Rectangle rectBounds = new Rectangle(c.Location.X, c.Location.Y, c.Width, c.Height);
			DrawImage(g, pic, rectBounds, dStyle, cPen);

			if(pic.IsMask) return;

			Color cPenRect = cPen;
			float fSelection = 1f;

			if(Type == TypePreviewPanel.Static)
			{
				if(pic.Status == EditorBoxStatus.Play)
				{
					cPenRect = Color.Lime;
					fSelection = 2.5f;
					DrawTimeline(g, new Rectangle(rectBounds.X, rectBounds.Y + rectBounds.Height - 5, rectBounds.Width, 5), pic, cPenRect);
				}
				else if(pic.Status == EditorBoxStatus.Locked)
				{
					cPenRect = Color.Violet;
					fSelection = 2.5f;
				}

				if(bSelected)
				{
					fSelection = 2.5f;
				}
			}

			using(Pen p = new Pen(cPenRect, fSelection))
			{
				if(Type == TypePreviewPanel.Editor | Type == TypePreviewPanel.Crop)
				{
					p.DashStyle = dStyle;
				}
				else if(Type == TypePreviewPanel.Static)
				{
					if(bSelected)
						p.DashStyle = dStyle;
					else
						p.DashStyle = DashStyle.Solid;
				}
				g.DrawRectangle(p, rectBounds);
			}

			if(Type == TypePreviewPanel.Editor | Type == TypePreviewPanel.Crop)
			{
				if(!pic.IsFixed)
				{
					if(bSelected && c.Enabled && (bSelected && pic.IsActive))
					{
						// Each handle square is _borderAnchor wide and centered iGap inside the
						// box: a box at (100,100) with iGap 2 and size 4 gets its top-left square
						// at (100,100).
						if(pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.MiddleLeft && pic.DockAnchor != ContentAlignments.BottomLeft && pic.DockAnchor != ContentAlignments.TopRight && pic.DockAnchor != ContentAlignments.TopCenter)
							DrawRectangle(g, new Rectangle(c.Location.X + iGap - _borderAnchor / 2, c.Location.Y + iGap - _borderAnchor / 2, _borderAnchor, _borderAnchor), cPenRect, bFirst);
						if(pic.DockAnchor != ContentAlignments.MiddleLeft && pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.BottomLeft)
							DrawRectangle(g, new Rectangle(c.Location.X + iGap - _borderAnchor / 2, c.Location.Y + iGap + (c.Height - iGap * 2) / 2 - _borderAnchor / 2, _borderAnchor, _borderAnchor), cPenRect, bFirst);
						if(pic.DockAnchor != ContentAlignments.TopRight && pic.DockAnchor != ContentAlignments.TopCenter && pic.DockAnchor != ContentAlignments.MiddleRight && pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.TopLeft)
							DrawRectangle(g, new Rectangle(c.Location.X + iGap + (c.Width - iGap * 2) - _borderAnchor / 2, c.Location.Y + iGap - _borderAnchor / 2, _borderAnchor, _borderAnchor), cPenRect, bFirst);
						if(pic.DockAnchor != ContentAlignments.TopCenter && pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.TopRight)
							DrawRectangle(g, new Rectangle(c.Location.X + iGap + (c.Width - iGap * 2) / 2 - _borderAnchor / 2, c.Location.Y + iGap - _borderAnchor / 2, _borderAnchor, _borderAnchor), cPenRect, bFirst);
						if(pic.DockAnchor != ContentAlignments.MiddleRight && pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.TopRight)
							DrawRectangle(g, new Rectangle(c.Location.X + iGap + (c.Width - iGap * 2) - _borderAnchor / 2, c.Location.Y + iGap + (c.Height - iGap * 2) / 2 - _borderAnchor / 2, _borderAnchor, _borderAnchor), cPenRect, bFirst);
						if(pic.DockAnchor != ContentAlignments.BottomLeft && pic.DockAnchor != ContentAlignments.MiddleLeft && pic.DockAnchor != ContentAlignments.BottomCenter && pic.DockAnchor != ContentAlignments.TopLeft && pic.DockAnchor != ContentAlignments.BottomRight)
							DrawRectangle(g, new Rectangle(c.Location.X + iGap - _borderAnchor / 2, c.Location.Y + iGap + (c.Height - iGap * 2) - _borderAnchor / 2, _borderAnchor, _borderAnchor), cPenRect, bFirst);
						if(pic.DockAnchor != ContentAlignments.BottomCenter && pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.BottomLeft)
							DrawRectangle(g, new Rectangle(c.Location.X + iGap + (c.Width - iGap * 2) / 2 - _borderAnchor / 2, c.Location.Y + iGap + (c.Height - iGap * 2) - _borderAnchor / 2, _borderAnchor, _borderAnchor), cPenRect, bFirst);
						if(pic.DockAnchor != ContentAlignments.BottomRight && pic.DockAnchor != ContentAlignments.BottomLeft && pic.DockAnchor != ContentAlignments.MiddleRight && pic.DockAnchor != ContentAlignments.BottomCenter && pic.DockAnchor != ContentAlignments.TopRight)
							DrawRectangle(g, new Rectangle(c.Location.X + iGap + (c.Width - iGap * 2) - _borderAnchor / 2, c.Location.Y + iGap + (c.Height - iGap * 2) - _borderAnchor / 2, _borderAnchor, _borderAnchor), cPenRect, bFirst);
					}
				}
			}

			// DrawToolTip draws only for the box under the pointer.
			if(bDrawToolTip) DrawToolTip(g, pic);

			pic = null;
		}
		#endregion
	}
}

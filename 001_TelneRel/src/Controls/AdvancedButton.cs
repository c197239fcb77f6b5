/*
 * A Krypton button that draws its own face: a rounded rectangle with a banded gradient, an
 * optional set of three nested circles, centred text and, when a menu image is set, a small image
 * in the bottom-right corner. A click inside that corner area raises OnMenuOpenClick instead of
 * the normal click handling. InitColors pulls every colour and the font from the current global
 * Krypton palette; ResizeControls works out every rectangle from the control size; the mouse
 * handlers set hover flags. OnPaint only reads those fields, so colours and geometry must be
 * refreshed before the next repaint.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using System.ComponentModel;

namespace TelneRel.Controls
{
	public class AdvancedButton : KryptonButton
	{
		Rectangle rectArea = new Rectangle();
		Rectangle rectText = new Rectangle();
		Rectangle externalRectCircle = new Rectangle();
		Rectangle centerRectCircle = new Rectangle();
		Rectangle internalRectCircle = new Rectangle();
		Rectangle menuPaintRect = new Rectangle();
		Rectangle menuRect = new Rectangle();
		bool _mouseHover = false;
		bool _mouseOpenMenuHover = false;
		bool _openMenuClick = false;
		int _radius = 5;
		//Paint
		Color _gradientCheckStartColor = Color.White;
		Color _gradientCheckEndColor = Color.Gray;
		Color _gradientCheckMiddleColor = Color.LightGray;
		Color _gradientStartColor = Color.White;
		Color _gradientEndColor = Color.Gray;
		Color _gradientMiddleColor = Color.LightGray;
		Color borderColor;
		Color textColor;
		Color disabledColor;
		//Click over pop image
		public event OnMenuOpenClickEventHandler OnMenuOpenClick;

		public bool IsVariableSize { get; set; }

		public AdvancedButton() : base()
		{
			// SupportsTransparentBackColor must be set before BackColor is set to Transparent
			// below, or that assignment is rejected.
			SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			SetStyle(ControlStyles.DoubleBuffer, true);
			SetStyle(ControlStyles.ResizeRedraw, true);
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
			UpdateStyles();
			MinimumSize = new Size(10, 10);
			BackColor = Color.Transparent;
			Size = new Size(20, 20);
			// IsVariableSize has no initializer, so it is still false here and this branch always
			// runs in the constructor; ResizeControls later replaces the value with a sixth of the
			// width.
			if (!IsVariableSize) _radius = rectArea.Width / 4;
			InitColors();
		}

		/// <summary>
		/// The setter does not repaint, and ResizeControls overwrites the value on every resize
		/// unless IsVariableSize is true, so a custom radius only lasts on variable-size buttons.
		/// </summary>
		public new int Radius
		{
			get { return _radius; }
			set { _radius = value; }
		}

		[Browsable(false)]
		public bool IsMenuButton { get { return MenuImageNormal != null; } }

		#region Menu Button
		[DefaultValue(null), RefreshProperties(RefreshProperties.All)]
		public Image MenuImageDisabled { get; set; }

		[DefaultValue(null), RefreshProperties(RefreshProperties.All)]
		public Image MenuImageNormal { get; set; }

		[DefaultValue(null), RefreshProperties(RefreshProperties.All)]
		public Image MenuImagePressed { get; set; }

		[DefaultValue(null), RefreshProperties(RefreshProperties.All)]
		public Image MenuImageTracking { get; set; }

		#endregion

		public bool HideLayoutCircles { get; set; }        

		protected override void OnEnabledChanged(EventArgs e)
		{
			base.OnEnabledChanged(e);
			InitColors();
			Invalidate();
		}

		protected override void OnGlobalPaletteChanged(object sender, EventArgs e)
		{
			base.OnGlobalPaletteChanged(sender, e);
			InitColors();
		}

		protected override void CreateHandle()
		{
			base.CreateHandle();
			InitColors();
			ResizeControls();
		}

		protected override void OnMouseEnter(EventArgs e)
		{
			base.OnMouseEnter(e);
			_mouseHover = true;
			Invalidate();
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			if (_mouseHover)
			{
				// The else belongs to the inner if, so the flag is cleared only while the pointer
				// is outside menuRect on a menu button.
				if (IsMenuButton) if (menuRect.Contains(e.Location)) _mouseOpenMenuHover = true; else _mouseOpenMenuHover = false;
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

		protected override void OnMouseClick(MouseEventArgs e)
		{
			// Clicks inside the menu area raise the menu event and skip the base handler; all
			// other clicks take the normal path.
			if (IsMenuButton && menuRect.Contains(e.Location))
			{
				if (OnMenuOpenClick != null) OnMenuOpenClick(this);
			}
			else base.OnMouseClick(e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (IsMenuButton) _openMenuClick = menuRect.Contains(e.Location); else _openMenuClick = false;
			base.OnMouseDown(e);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			ResizeControls();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (e == null || e.Graphics == null) return;
			Graphics g = e.Graphics;
			GraphicsState gs = g.Save();
			try
			{
				// Anti-aliasing and ClearType are used only when a palette exists and it does not
				// use system colours.
				if (KryptonManager.CurrentGlobalPalette != null && !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
				{
					g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
					g.SmoothingMode = SmoothingMode.AntiAlias;
				}
				ColorBlend cb = null;
				//Draw button base            
				using (GraphicsPath gp = new GraphicsPath())
				{
					// Traces the outline clockwise from the top edge, with a corner arc in a
					// _radius-by-_radius box after each straight side, then closes it for filling
					// and stroking.
					gp.AddLine(rectArea.X + _radius, rectArea.Y, rectArea.X + rectArea.Width - _radius, rectArea.Y);
					gp.AddArc(rectArea.X + rectArea.Width - _radius, rectArea.Y, _radius, _radius, 270, 90);
					gp.AddLine(rectArea.X + rectArea.Width, rectArea.Y + _radius, rectArea.X + rectArea.Width, rectArea.Y + rectArea.Height - _radius);
					gp.AddArc(rectArea.X + rectArea.Width - _radius, rectArea.Y + rectArea.Height - _radius, _radius, _radius, 0, 90);
					gp.AddLine(rectArea.X + rectArea.Width - _radius, rectArea.Y + rectArea.Height, rectArea.X + _radius, rectArea.Y + rectArea.Height);
					gp.AddArc(rectArea.X, rectArea.Y + rectArea.Height - _radius, _radius, _radius, 90, 90);
					gp.AddLine(rectArea.X, rectArea.Y + rectArea.Height - _radius, rectArea.X, rectArea.Y + _radius);
					gp.AddArc(rectArea.X, rectArea.Y, _radius, _radius, 180, 90);
					gp.CloseFigure();
					//Gradient background
					using (LinearGradientBrush lgb = new LinearGradientBrush(rectArea, _gradientStartColor, _gradientEndColor, LinearGradientMode.Vertical))
					{
						DrawBlendGradient(g, rectArea, gp, _gradientStartColor, _gradientEndColor, _gradientMiddleColor, 90);
					}
					//Border
					Color bordercol = borderColor;
					using (System.Drawing.Pen p = new System.Drawing.Pen(bordercol))
					{
						g.DrawPath(p, gp);
					}
				}
				cb = null;
				//Drw circle area
				if (!HideLayoutCircles)
				{
					using (LinearGradientBrush ebrush = new LinearGradientBrush(new Rectangle(externalRectCircle.X, externalRectCircle.Y, externalRectCircle.Width + 2, externalRectCircle.Height + 2), ControlPaint.Dark(_gradientEndColor), _gradientStartColor, LinearGradientMode.Vertical))
					{
						g.FillEllipse(ebrush, externalRectCircle);
					}
					// Hovering over the body but not the menu area paints the middle ring with the
					// palette's checked colours; otherwise it uses the normal end and middle
					// colours.
					if (!_mouseOpenMenuHover & _mouseHover) cb = GetCircleBlend(_gradientCheckStartColor, _gradientCheckMiddleColor);
					else cb = GetCircleBlend(_gradientEndColor, _gradientMiddleColor);
					// The two end colours given to the brush are replaced by the three-stop blend
					// assigned on the next line.
					using (LinearGradientBrush cbrush = new LinearGradientBrush(rectArea, cb.Colors[0], cb.Colors[2], 45))
					{
						cbrush.InterpolationColors = cb;
						g.FillEllipse(cbrush, centerRectCircle);
					}
					cb = GetRectBlend(_gradientStartColor, _gradientEndColor, _gradientMiddleColor);
					using (LinearGradientBrush ibrush = new LinearGradientBrush(rectArea, cb.Colors[0], cb.Colors[4], 90))
					{
						ibrush.InterpolationColors = cb;
						g.FillEllipse(ibrush, internalRectCircle);
					}
				}
				cb = null;
				//Draw icon image in internalRect position
				if (MenuImageNormal != null)
				{
					// Image priority: disabled image when disabled, pressed image while the
					// pointer is over the menu area, otherwise the normal image.
					if (!Enabled && MenuImageDisabled != null) g.DrawImage(MenuImageDisabled, menuPaintRect);
					else if (_mouseOpenMenuHover && MenuImagePressed != null) g.DrawImage(MenuImagePressed, menuPaintRect);
					else g.DrawImage(MenuImageNormal, menuPaintRect);
				}
				//Draw button text
				Color txtColor = textColor;
				// Disabled text uses the palette's disabled colour; body hover without menu hover
				// uses the checked start colour, matching the ring.
				if (!Enabled) txtColor = disabledColor; else if (!_mouseOpenMenuHover & _mouseHover) txtColor = _gradientCheckStartColor;
				if (!String.IsNullOrEmpty(Text) && Font != null)
				{
					using (System.Drawing.SolidBrush b = new System.Drawing.SolidBrush(txtColor))
					{
						using (System.Drawing.StringFormat sF = new System.Drawing.StringFormat())
						{
							sF.Alignment = System.Drawing.StringAlignment.Center;
							sF.LineAlignment = System.Drawing.StringAlignment.Center;
							using (Font f = new Font(Font.FontFamily, Font.Size, Font.Style, Font.Unit, Font.GdiCharSet, Font.GdiVerticalFont))
							{
								g.DrawString(Text, f, b, rectText, sF);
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
				if (g != null && gs != null) g.Restore(gs);
			}
			g = null;
			gs = null;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				DisposeMenuImages();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Returns without change when there is no global palette, leaving the previous colours in
		/// place. Disabled buttons get lightened background and border colours.
		/// </summary>
		private void InitColors()
		{
			IPalette activepalette = KryptonManager.CurrentGlobalPalette;
			if (activepalette == null) return;
			if (!Enabled)
			{
				_gradientStartColor = activepalette.GetBackColor1(PaletteBackStyle.ButtonLowProfile, PaletteState.Normal);
				_gradientEndColor = ControlPaint.Light(activepalette.ColorTable.OverflowButtonGradientEnd);
				_gradientMiddleColor = ControlPaint.Light(activepalette.GetBackColor1(PaletteBackStyle.FormCheckBuffer, PaletteState.Normal));
				borderColor = ControlPaint.Light(activepalette.ColorTable.ToolStripBorder);
			}
			else
			{
				_gradientStartColor = activepalette.GetBackColor1(PaletteBackStyle.ButtonLowProfile, PaletteState.Normal);
				_gradientEndColor = activepalette.ColorTable.OverflowButtonGradientEnd;
				_gradientMiddleColor = activepalette.GetBackColor1(PaletteBackStyle.FormCheckBuffer, PaletteState.Normal);
				borderColor = activepalette.ColorTable.ToolStripBorder;
			}
			_gradientCheckStartColor = activepalette.ColorTable.ButtonCheckedGradientBegin;
			_gradientCheckEndColor = activepalette.ColorTable.ButtonCheckedGradientEnd;
			_gradientCheckMiddleColor = activepalette.ColorTable.ButtonCheckedGradientMiddle;
			textColor = activepalette.GetContentShortTextColor1(PaletteContentStyle.ButtonStandaloneProfile, PaletteState.Normal);
			disabledColor = activepalette.GetContentShortTextColor1(PaletteContentStyle.ButtonStandaloneProfile, PaletteState.Disabled);
			// Overwrites any Font set on the control each time this runs, including on enable
			// changes, palette changes and handle creation.
			Font = activepalette.GetContentShortTextFont(PaletteContentStyle.ButtonLowProfile, PaletteState.Normal);
			activepalette = null;
			Invalidate();
		}

		/// <summary>
		/// Five stops give a light top band, a sharp dark-then-middle step at 0.45 to 0.46, and a
		/// fade to a darkened bottom colour. At a vertical angle over a 19-pixel-high area the step
		/// falls about 8.5 pixels down.
		/// </summary>
		private ColorBlend GetRectBlend(Color LightColor, Color DarkColor, Color MiddleColor)
		{
			ColorBlend cbColors = new ColorBlend(5);
			cbColors.Positions[0] = 0f;
			cbColors.Colors[0] = ControlPaint.Light(LightColor);
			cbColors.Positions[1] = 0.4f;
			cbColors.Colors[1] = ControlPaint.Light(LightColor);
			cbColors.Positions[2] = 0.45f;
			cbColors.Colors[2] = ControlPaint.Dark(MiddleColor);
			cbColors.Positions[3] = 0.46f;
			cbColors.Colors[3] = MiddleColor;
			cbColors.Positions[4] = 1f;
			cbColors.Colors[4] = ControlPaint.Dark(DarkColor);
			return cbColors;
		}

		/// <summary>
		/// Symmetric blend: darkened colour at both ends and a lightened middle colour at the
		/// halfway point.
		/// </summary>
		private ColorBlend GetCircleBlend(Color DarkColor, Color MiddleColor)
		{
			ColorBlend cbColors = new ColorBlend(3);
			cbColors.Positions[0] = 0f;
			cbColors.Colors[0] = ControlPaint.Dark(DarkColor);
			cbColors.Positions[1] = 0.5f;
			cbColors.Colors[1] = ControlPaint.Light(MiddleColor);
			cbColors.Positions[2] = 1f;
			cbColors.Colors[2] = ControlPaint.Dark(DarkColor);
			return cbColors;
		}

		/// <summary>
		/// Fills the given path with a GetRectBlend gradient laid out over rect at the given angle;
		/// the caller strokes the border afterwards.
		/// </summary>
		private void DrawBlendGradient(Graphics g, Rectangle rect, GraphicsPath gp, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
		{
			if (g == null) return;
			ColorBlend cbColors = null;
			cbColors = GetRectBlend(LightColor, DarkColor, MiddleColor);
			using (LinearGradientBrush linBrush = new LinearGradientBrush(rect, cbColors.Colors[0],
					cbColors.Colors[4], Angle))
			{
				linBrush.InterpolationColors = cbColors;
				g.FillPath(linBrush, gp);
			}
			cbColors = null;
		}

		/// <summary>
		/// Example with Width 30 and fixed size: Height becomes 30, rectArea is 29 by 29, newSize
		/// is 19, radius 4, margin 1, xMargin 5 and yMargin 4. That gives circles at (4,3) sized
		/// 21, at (5,4) sized 19 and at (6,5) sized 17, menuRect at (23,23) sized 9 and
		/// menuPaintRect at (22,22) sized 6.
		/// </summary>
		private void ResizeControls()
		{
			if (!IsVariableSize) Height = Width;
			rectArea = new Rectangle(0, 0, Width - 1, Height - 1);
			// Text rectangle is one pixel larger than the control on each side, and the text is
			// centred within it.
			rectText = new Rectangle(-1, -1, Width + 1, Height + 1);
			int newSize = ((rectArea.Width - rectArea.X) * 2) / 3;
			if (!IsVariableSize) _radius = rectArea.Width / 6;
			// Below a rectArea width of 8, newSize is 4 or less and the circle and menu rectangles
			// keep their earlier values.
			if (newSize <= 4) return;

			int margin = newSize / 12;
			int xMargin = ((rectArea.Width - rectArea.X) / 2) - (newSize / 2);
			int yMargin = ((rectArea.Height - rectArea.Y) / 2) - (newSize / 2) - 1;
			externalRectCircle = new Rectangle(xMargin - margin, yMargin - margin, newSize + margin * 2, newSize + margin * 2);
			centerRectCircle = new Rectangle(xMargin, yMargin, newSize, newSize);
			internalRectCircle = new Rectangle(xMargin + margin, yMargin + margin, newSize - margin * 2, newSize - margin * 2);
			menuRect = new Rectangle(new Point(Width - (newSize / 2) + (margin * 2), Height - (newSize / 2) + (margin * 2)), new Size(newSize / 2, newSize / 2));
			Size menuSize = new Size((newSize / 3), (newSize / 3));
			menuPaintRect = new Rectangle(new Point(Width - menuSize.Width - 2, Height - menuSize.Height - 2), menuSize);
		}

		/// <summary>
		/// Each image is disposed in its own try so a failure on one does not stop the rest. Images
		/// assigned to the menu properties belong to the button and are disposed with it, so they
		/// should not be shared with other controls.
		/// </summary>
		private void DisposeMenuImages()
		{
			try
			{
				if (MenuImageNormal != null) MenuImageNormal.Dispose();
			}
			catch { }
			try
			{
				if (MenuImageDisabled != null) MenuImageDisabled.Dispose();
			}
			catch { }
			try
			{
				if (MenuImagePressed != null) MenuImagePressed.Dispose();
			}
			catch { }
			try
			{
				if (MenuImageTracking != null) MenuImageTracking.Dispose();
			}
			catch { }
		}

		/// <summary>
		/// The handler receives the button whose menu area was clicked.
		/// </summary>
		public delegate void OnMenuOpenClickEventHandler(AdvancedButton sender);
	}
}

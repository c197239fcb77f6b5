/*
 * A drawn fader (slider) control for WinForms that takes mouse drags and touch events. Presses,
 * moves and releases all go through FaderCursorDown, FaderCursorMove and FaderCursorUp, which
 * share the press point, the last cursor point and two flags. A drag along the slider's axis
 * changes the value through SetValue. A drag across the axis raises the base OnScroll event
 * instead. ResizeControl turns the value, size and orientation into cached rectangles and tick
 * positions, and OnPaint draws only from that cache, so every change that alters geometry calls
 * ResizeControl before Invalidate. FaderDesigner hides layout and text properties that the fader
 * does not use.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Collections;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing;
using System.Drawing.Imaging;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Runtime.CompilerServices;

namespace TelneRel.Controls.Oxygen
{
	#region Fader control
	[Serializable]
	[Designer(typeof(FaderDesigner))]
	[ToolboxBitmap(typeof(HScrollBar))]
	[DefaultEvent("ValueChanged")]
	[DefaultProperty("Name")]
	public class Fader : TouchControl, IParentColor, IBackColor, IAlternativeColor
	{
		// construct
		public Fader() : base()
		{
            // Double buffering stops flicker, because every move repaints the whole control after
            // clearing it.
            DoubleBuffered = true;
            parentColor = Color.Black;
			BackColor = Color.Black;
			ForeColor = Color.Black;
            labelColor = Color.Black;
			Label = string.Empty;
            labelArea = RectangleF.Empty;
            scrollPosition = Point.Empty;
			mouseLocation = Point.Empty;
			toggleArea = Rectangle.Empty;
			faderArea = Rectangle.Empty;
			brickSize = Size.Empty;
            pntBrick = PointF.Empty;
			// Border and thickness feed into every rectangle and corner radius that ResizeControl
			// and the draw methods compute.
			border = 2;
			sliderThickness = 10;
            // event
            TouchDown += new EventHandler<WMTouchEventArgs>(OnTouchDownHandler);
            TouchUp += new EventHandler<WMTouchEventArgs>(OnTouchUpHandler);
            TouchMove += new EventHandler<WMTouchEventArgs>(OnTouchMoveHandler);
		}

        // event
        public event FaderValueChangedHandler ValueChanged;

        // process
		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
            // Layout needs the final Width and Height, so the geometry is rebuilt as soon as the
            // handle exists.
            ResizeControl();
			this.Invalidate();
		}

        protected void OnTouchDownHandler(object sender, WMTouchEventArgs e)
        {
            if (e == null) return;
            // A touch press only records the point; nothing changes until a move arrives.
            FaderCursorDown(new Point(e.LocationX, e.LocationY));
        }

        protected void OnTouchUpHandler(object sender, WMTouchEventArgs e)
        {
            if (e == null) return;
            // Passing Point.Empty clears both stored points, which ends the drag for both
            // handlers.
            FaderCursorUp(Point.Empty);
        }

        protected void OnTouchMoveHandler(object sender, WMTouchEventArgs e)
        {
            if (e == null) return;
            FaderCursorMove(new Point(e.LocationX, e.LocationY));
        }

		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			// Only the left button drives the fader; other buttons still reach the base handlers.
			if(e.Button != MouseButtons.Left)
				return;
			FaderCursorDown(e.Location);
		}

		protected override void OnMouseUp(MouseEventArgs e)
		{
			base.OnMouseUp (e);
			if (e.Button != MouseButtons.Left)
				return;
			FaderCursorUp(Point.Empty);
		}

		protected override void OnMouseMove(MouseEventArgs e)
		{
			base.OnMouseMove (e);
			if (e.Button != MouseButtons.Left)
				return;
			// Moves with no button held are ignored, because a drag needs the left button down.
			FaderCursorMove(e.Location);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Graphics g = e.Graphics;
			GraphicsState gstate = g.Save();
			try
			{
				g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;
				g.InterpolationMode = InterpolationMode.HighQualityBilinear;
				g.CompositingQuality = CompositingQuality.HighQuality;
				g.PixelOffsetMode = PixelOffsetMode.HighQuality;
				g.SmoothingMode = SmoothingMode.AntiAlias;
				// The parent's color is painted first because the rounded track and knob do not
				// cover the whole client area.
				g.Clear(parentColor);
                // Drawing order sets stacking: track, then scale ticks and numbers, then knob,
                // then label on top of the knob.
                DrawBackgroundFader(ref g);
				DrawScale(ref g);
				DrawFader(ref g);
                DrawlLabel(ref g);
			}
			finally
			{
				// The saved graphics state is restored even when a draw call throws, so later
				// painting keeps its own settings.
				if (g != null && gstate != null)
					g.Restore(gstate);
			}
			g = null;
			gstate = null;
		}

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            ResizeControl();
            this.Invalidate();
        }

        protected override void Dispose(bool disposing)
        {
            // Removing a new delegate with the same target and method detaches the handler that
            // the constructor attached.
            TouchDown -= new EventHandler<WMTouchEventArgs>(OnTouchDownHandler);
            TouchUp -= new EventHandler<WMTouchEventArgs>(OnTouchUpHandler);
            TouchMove -= new EventHandler<WMTouchEventArgs>(OnTouchMoveHandler);
            base.Dispose(disposing);
        }

		private void FaderCursorDown(Point pt)
		{
			// Both points start at the press location. ScrollMove measures from scrollPosition,
			// and MouseCursorMove measures from mouseLocation.
			scrollPosition = pt;
			mouseLocation = pt;
		}

        private void FaderCursorUp(Point pt)
        {
            scrollPosition = pt;
            mouseLocation = pt;
            // Clearing both flags lets the next drag choose between value change and scroll again.
            isScrolling = false;
            isChanging = false;
            this.Invalidate();
        }

		private void FaderCursorMove(Point pt)
		{
			// Value change runs first. Once it sets isChanging, ScrollMove exits for the rest of
			// the drag. Once ScrollMove sets isScrolling, MouseCursorMove exits instead.
			MouseCursorMove(pt);
			ScrollMove(pt);
		}

		private void ScrollMove(Point pt)
		{
			if(scrollPosition.IsEmpty) return;
			if(max == min) return;
			if(isChanging) return;
			// Uses the axis across the slider: the Y coordinate for a horizontal fader, the X
			// coordinate for a vertical one.
			int y0 = (direction == SliderOrientation.Horizontal) ? pt.Y : pt.X;
			int y1 = (direction == SliderOrientation.Horizontal) ? scrollPosition.Y : scrollPosition.X;
			// A dead zone of 4 pixels keeps a small wobble across the axis from counting as a
			// scroll.
			if(Math.Abs(y0 - y1) <= 4) return;
			// Sends the distance from the press point, so the scroll value grows as the drag moves
			// further away.
			FaderScrollValue(y1 -y0);
			isScrolling = true;
		}

		private void FaderScrollValue(int value)
		{
			// Positive distances are increments and negative ones decrements. A size above 10 is
			// "large", for example 12 gives LargeIncrement and -7 gives SmallDecrement.
			ScrollEventType evt = value > 0 ? (value > 10 ? ScrollEventType.LargeIncrement : ScrollEventType.SmallIncrement) : (value < -10 ? ScrollEventType.LargeDecrement : ScrollEventType.SmallDecrement);
			base.OnScroll(new ScrollEventArgs(evt, value));
		}

		private void MouseCursorMove(Point pt)
		{
			// Without a recorded press (Point.Empty) no drag is in progress.
			if(mouseLocation.IsEmpty) return;
			if(max == min) return;
			if(isScrolling) return;
			int current = (direction == SliderOrientation.Horizontal) ? pt.X : pt.Y;
			int prev = (direction == SliderOrientation.Horizontal) ? mouseLocation.X : mouseLocation.Y;
			if(current == prev) return;
			// Pixel positions map to value units over the travel length (Width or Height minus
			// sliderThickness). A vertical fader is inverted so that up raises the value. For
			// example, with Height 210, thickness 10 and range 100, current 100 gives
			// (200-100)/200*100 = 50, and prev 102 gives 49.
			int cd0 = (direction == SliderOrientation.Horizontal) ? (int)(current * 1.0 * Math.Abs(max - min) / (Width - sliderThickness)) : (int)(((Height - sliderThickness) - current * 1.0) / (Height - sliderThickness) * Math.Abs(max - min));
			int cd1 = (direction == SliderOrientation.Horizontal) ? (int)(prev * 1.0 * Math.Abs(max - min) / (Width - sliderThickness)) : (int)(((Height - sliderThickness) - prev * 1.0) / (Height - sliderThickness) * Math.Abs(max - min));
			// Both positions are truncated to whole units, so moves smaller than one unit are
			// dropped. mouseLocation is left unchanged in that case, and small moves add up until
			// a unit is crossed.
			if(cd0 == cd1) return;
			// Applies the difference in units rather than an absolute position, so grabbing
			// anywhere on the track does not make the knob jump.
			SetValue(fader + (cd0 - cd1));
			// The base point moves only after a value step, which keeps the rounding remainder for
			// the next move.
			mouseLocation = pt;
			ResizeControl();
			// From here on this drag can no longer turn into a scroll.
			isChanging = true;
			this.Invalidate();
		}

		private void SetValue(int value)
		{
			// Clamps to [min, max] before comparing, so out-of-range input can still change the
			// value, for example 150 becomes 100.
			if(value > max) value = max;
			if(value < min) value = min;
			if(fader == value) return;
			double prev = fader;
			fader = value;
            // The event receives the old and new values, and it fires before the layout is
            // rebuilt.
            if (ValueChanged != null) ValueChanged(this, new FaderEventArgs(prev, fader));
			ResizeControl();
			this.Invalidate();
		}

		private void ResizeControl()
		{
			// The track sits in the middle quarter across the axis (from 3/8 to 5/8 of that size)
			// and is inset by half a knob at each end. With Height 240 and brick 40, a vertical
			// track starts at y=20 and is 200 high.
			toggleArea = (direction == SliderOrientation.Horizontal) ? new Rectangle(brick / 2, Height * 3 / 8, Width - brick, Height / 4) : new Rectangle(Width * 3 / 8, brick / 2, 
				Width / 4, Height - brick);
			int bricksize0 = (int)Math.Ceiling((Width - border * 2.0));
			int bricksize1 = (int)Math.Ceiling((Height - border * 2.0));
			// The knob is always brick pixels long along the axis and spans the control across it,
			// less the border on both sides.
			brickSize = (direction == SliderOrientation.Horizontal) ? new Size(brick, bricksize1) : new Size(bricksize0, brick);
			// With a zero range there is no value-to-pixel mapping. The code returns here, before
			// the knob position, tick points and fill rectangle are updated, which also avoids a
			// division by zero.
			if(max == min) return;
			int X = (direction == SliderOrientation.Horizontal) ? 0 : border;
			int Y = (direction == SliderOrientation.Horizontal) ? border : 0;
			int X0 = (direction == SliderOrientation.Horizontal) ? (int)(Math.Abs(fader - min) * 1.0 / Math.Abs(max - min) * toggleArea.Width) : 0;
			if(X0 > toggleArea.Width) X0 = toggleArea.Width;
			if(direction == SliderOrientation.Horizontal && X0 < 0) X0 = 0;
			// Vertical positions count from the top, so higher values sit higher. With fader 25,
			// range 0–100 and track height 200, Y0 = 200 - 50 = 150.
			int Y0 = (direction == SliderOrientation.Horizontal) ? 0 : toggleArea.Height - (int)(Math.Abs(fader - min) * 1.0 / Math.Abs(max - min) * toggleArea.Height);
			if(Y0 > toggleArea.Height) Y0 = toggleArea.Height;
			if(direction == SliderOrientation.Vertical && Y0 < 0) Y0 = 0;
			for(int i = 0; i < scaleMeters.Count; i++)
			{
                // Each tick's dB value maps to a position on a logarithmic curve over the range.
                // For range 100, 0 dB gives 10^0*100 = 100 (the top), -20 dB gives 10^(-0.306)*100
                // ≈ 49.5, and MutedB gives 10^(-2.2)*100 ≈ 0.63.
                double f = (Math.Pow(Math.Pow(10, ((scaleMeters[i].Value / (MutedB * -1)) * 44) / 20), 1)) * (Math.Abs(max - min) * 1.0);
				int scheme0 = (direction == SliderOrientation.Horizontal) ? (int)(Math.Abs(f - min) * 1.0 / Math.Abs(max - min) * toggleArea.Width) : 0;
				if(scheme0 > toggleArea.Width) scheme0 = toggleArea.Width;
				if(direction == SliderOrientation.Horizontal && scheme0 < 0) scheme0 = 0;
				int scheme1 = (direction == SliderOrientation.Horizontal) ? 0 : toggleArea.Height - (int)(Math.Abs(f - min) * 1.0 / Math.Abs(max - min) * toggleArea.Height);
				if(scheme1 > toggleArea.Height) scheme1 = toggleArea.Height;
				if(direction == SliderOrientation.Vertical && scheme1 < 0) scheme1 = 0;
				// Adding brick/2 moves the tick from track coordinates into control coordinates,
				// because the track is inset by half a knob.
				scaleMeters[i].SetPoint(new Point(scheme0 + brick / 2, scheme1 + brick / 2), this.Size, direction);
			}
			pntBrick = new PointF(X0 + X, Y0 + Y);
            // The label box starts at the knob's corner and spans the knob, trimmed by a quarter
            // brick at each end, so the text centres on the knob.
            labelArea = new RectangleF(X0, Y0 + brick / 4, brickSize.Width + border * 2, brickSize.Height - brick / 2);
			// faderArea is the part of the track beyond the knob: to its right when horizontal,
			// below it when vertical. Its size shrinks to zero or less as the knob reaches that
			// end.
			faderArea = (direction == SliderOrientation.Horizontal) ? 
				new Rectangle((int)(pntBrick.X + border + (brick / 2)), (Height * 3 / 8) + border, (int)(Width - pntBrick.X - (border * 2) - (brick)), (Height / 4) - (border * 2)) : 
				new Rectangle((Width * 3 / 8) + border, (int)(pntBrick.Y + border + (brick / 2)), (Width / 4) - (border * 2), (int)(Height - pntBrick.Y - (border * 2) - (brick)));
		}

		private void DrawlLabel(ref Graphics g)
		{
            if (g == null) return;
            if (string.IsNullOrEmpty(label)) return;
            using (StringFormat sf = new StringFormat())
            {
                sf.Alignment = StringAlignment.Center;
				sf.LineAlignment = StringAlignment.Center;
                // A disabled control shows a lighter label color.
                Color color = (Enabled) ? labelColor : ControlPaint.Light(labelColor);
                using (SolidBrush b = new SolidBrush(color))
				{
                    g.DrawString(label, Font, b, labelArea, sf);
				}
			}
		}

		private void DrawScale(ref Graphics g)
		{
            if (g == null) return;
			// An empty scale list means no ticks and no numbers.
			if(scaleMeters == null || scaleMeters.Count <= 0) return;
			if(Font == null) return;
			// The font is copied with a Regular style so that tick numbers ignore any bold or
			// italic set on the control.
			using(Font f = new Font(Font.FontFamily, Font.Size, FontStyle.Regular, Font.Unit, Font.GdiCharSet))
			{
				using(SolidBrush b = new SolidBrush(labelColor))
				{
					using(Pen p = new Pen(labelColor))
					{
						for(int i = 0; i < scaleMeters.Count; i++)
						{
							g.DrawLine(p, scaleMeters[i].Line1[0], scaleMeters[i].Line1[1]);
							g.DrawLine(p, scaleMeters[i].Line2[0], scaleMeters[i].Line2[1]);
							// Each number is drawn at the end of the second tick segment, raised
							// by the font size.
							g.DrawString(scaleMeters[i].ToString(), f, b, scaleMeters[i].Line2[1].X, scaleMeters[i].Line2[1].Y - f.Size);
						}
					}
				}
			}
		}

		private void DrawBackgroundFader(ref Graphics g)
		{
			if(g == null) return;
			// The corner diameter is a fifth of the slider thickness, using integer division, so a
			// thickness of 10 gives 2 and anything under 5 gives square corners.
			int curve = sliderThickness / 5;
			using(GraphicsPath gp = new GraphicsPath())
			{
				// Four quarter arcs joined by straight edges make a rounded rectangle inside
				// toggleArea, inset by half the border.
				gp.AddArc(new Rectangle(toggleArea.X + border / 2, toggleArea.Y + border / 2, curve, curve), 180f, 90f);
				gp.AddLine(toggleArea.X + curve / 2, toggleArea.Y + border / 2, toggleArea.X + toggleArea.Width - curve / 2, toggleArea.Y + border / 2);
				gp.AddArc(new Rectangle(toggleArea.X + toggleArea.Width - curve - border / 2, toggleArea.Y + border / 2, curve, curve), 270, 90f);
				gp.AddLine(toggleArea.X + toggleArea.Width - border / 2, toggleArea.Y + curve / 2, toggleArea.X + toggleArea.Width - border / 2, 
					toggleArea.Y + toggleArea.Height - curve / 2 - border / 2);
				gp.AddArc(new Rectangle(toggleArea.X + toggleArea.Width - curve - border / 2, toggleArea.Y + toggleArea.Height - curve - border / 2, curve, curve), 0f, 90f);
				gp.AddLine(toggleArea.X + toggleArea.Width - curve / 2, toggleArea.Y + toggleArea.Height - border / 2, toggleArea.X + curve / 2,
					toggleArea.Y + toggleArea.Height - border / 2);
				gp.AddArc(new Rectangle(toggleArea.X + border / 2, toggleArea.Y + toggleArea.Height - curve - border / 2, curve, curve), 90, 90f);
				gp.AddLine(toggleArea.X + border / 2, toggleArea.Y + toggleArea.Height - curve / 2 - border / 2, toggleArea.X + border / 2, toggleArea.Y + curve / 2);
				using(SolidBrush b = new SolidBrush(this.BackColor))
				{
					g.FillPath(b, gp);
				}
			}
		}

		private void DrawFader(ref Graphics g)
		{
			if(g == null) return;
            // A half-pixel shift across the axis lines up the knob outline with the pixel grid.
            float X1 = pntBrick.X + ((direction == SliderOrientation.Horizontal) ? 0 : 0.5f);
            float Y1 = pntBrick.Y + ((direction == SliderOrientation.Horizontal) ? 0.5f : 0);
			int FX = 8;
			// An 8-pixel strip through the middle of the knob is cut out of its fill, which leaves
			// a visible line in the knob.
			RectangleF fillArea = new RectangleF(X1, Y1 + brickSize.Height / 2 - FX / 2, brickSize.Width, FX);
			int curve = sliderThickness / 5;
			// The remaining-track fill is skipped when the knob sits at the end, where faderArea
			// has no positive size.
			if(faderArea.Height > 0 & faderArea.Width > 0)
			{
				using(GraphicsPath gp = new GraphicsPath())
				{
					gp.AddArc(new Rectangle(faderArea.X + border / 2, faderArea.Y + border / 2, curve, curve), 180f, 90f);
					gp.AddLine(faderArea.X + curve/ 2, faderArea.Y + border / 2, faderArea.X + faderArea.Width - curve / 2, faderArea.Y + border / 2);
					gp.AddArc(new Rectangle(faderArea.X + faderArea.Width - curve - border / 2, faderArea.Y + border / 2, curve, curve), 270, 90f);
					gp.AddLine(faderArea.X + faderArea.Width - border / 2, faderArea.Y + curve / 2, faderArea.X + faderArea.Width - border / 2, 
						faderArea.Y + faderArea.Height - curve / 2 - border / 2);
					gp.AddArc(new Rectangle(faderArea.X + faderArea.Width - curve - border / 2, faderArea.Y + faderArea.Height - curve - border / 2, curve, curve), 0f, 90f);
					gp.AddLine(faderArea.X + faderArea.Width - curve / 2, faderArea.Y + faderArea.Height - border / 2, faderArea.X + curve / 2,
						faderArea.Y + faderArea.Height - border / 2);
					gp.AddArc(new Rectangle(faderArea.X + border / 2, faderArea.Y + faderArea.Height - curve - border / 2, curve, curve), 90, 90f);
					gp.AddLine(faderArea.X + border / 2, faderArea.Y + faderArea.Height - curve / 2 - border / 2, faderArea.X + border / 2, faderArea.Y + curve / 2);
					using(SolidBrush b = new SolidBrush(this.ForeColor))
					{
						g.FillPath(b, gp);
					}
				}
			} 
			// The knob uses a larger corner radius (half the thickness) than the track.
			curve = sliderThickness / 2;
			g.ResetClip();
			using(GraphicsPath gp = new GraphicsPath())
			{
				gp.AddArc(new RectangleF(X1, Y1, curve, curve), 180, 90f);
				gp.AddLine(X1 + (curve / 2), Y1, X1 + brickSize.Width - (curve / 2), Y1);
				gp.AddArc(new RectangleF(X1 + brickSize.Width - curve, Y1, curve, curve), 270, 90f);
				gp.AddLine(X1 + brickSize.Width, Y1 + (curve / 2), X1 + brickSize.Width, Y1 + brickSize.Height - (curve / 2));
				gp.AddArc(new RectangleF(X1 + brickSize.Width - curve, Y1 + brickSize.Height - curve, curve, curve), 0, 90f);
				gp.AddLine(X1 + brickSize.Width - (curve / 2), Y1 + brickSize.Height, X1 + curve / 2, Y1 + brickSize.Height);
				gp.AddArc(new RectangleF(X1, Y1 + brickSize.Height - curve, curve, curve), 90, 90f);
				gp.AddLine(X1, Y1 + brickSize.Height - (curve / 2), X1, Y1 + curve / 2);
				gp.CloseFigure();
				using(Region reg = new Region(gp))
				{
					// The outline pen is half the border wide, by integer division, so border 2
					// gives a 1-pixel line.
					using(Pen p = new Pen(this.ForeColor, (float)(border / 2)))
					{
						g.DrawPath(p, gp);
					}
					reg.Exclude(fillArea);
					// The knob body uses ForeColor at the AlphaForecolor opacity, so the track
					// shows through.
					using(SolidBrush b = new SolidBrush(Color.FromArgb(alphaForecolor, this.ForeColor)))
					{
						g.FillRegion(b, reg);
					}
				}
			}
		}

		private System.Drawing.Color Blend(double amount)
		{
			// Mixes the two colors linearly. With amount 1 the result is ForeColor, with 0 it is
			// BackColor, and with 0.5 each channel is their average.
			byte r = (byte)(((ForeColor.R * amount) + (BackColor.R * (1 - amount))));
			byte g = (byte)(((ForeColor.G * amount) + (BackColor.G * (1 - amount))));
			byte b = (byte)(((ForeColor.B * amount) + (BackColor.B * (1 - amount))));
			return Color.FromArgb(r, g, b);
		}

		// class ScaleMeter
		private class ScaleMeter
		{
            // property
            public double Value { get; set; }
            /// <summary>
            /// Each line holds exactly two points, a start and an end, which SetPoint overwrites on
            /// every layout pass.
            /// </summary>
            public List<Point> Line1 { get; set; }
            public List<Point> Line2 { get; set; }

            // construct
			public ScaleMeter(double value)
			{
                Value = value;
                Line1 = new List<Point>() { Point.Empty, Point.Empty };
                Line2 = new List<Point>() { Point.Empty, Point.Empty };
			}

            // process
			public void SetPoint(Point pnt, Size bound, SliderOrientation direction)
			{
				if(direction == SliderOrientation.Horizontal)
				{
					// Tick sizes scale with the control across the axis. With Width 60 a vertical
					// tick runs from 0 to 10 px beside the point and the second one from 30 to 40
					// px, leaving a gap for the track.
					int s = bound.Height / 6;
					Line1[0] = pnt;
					Line1[1] = new Point(pnt.X, pnt.Y + s);
					Line2[0] = new Point(pnt.X, pnt.Y + s * 3);
					Line2[1] = new Point(pnt.X, pnt.Y + s * 4);
				} else
				{
					int s = bound.Width / 6;
					Line1[0] = pnt;
					Line1[1] = new Point(pnt.X + s, pnt.Y);
					Line2[0] = new Point(pnt.X + s * 3, pnt.Y);
					Line2[1] = new Point(pnt.X + s * 4, pnt.Y);
				}
			}

            // override
			public override string ToString()
			{
                // Values at or below MutedB print as the infinity symbol. Other values print as
                // whole absolute numbers, so -20 shows as "20".
                return (Value <= MutedB) ? Infinity : ((int)Math.Abs(Value)).ToString();
			}
		}

        // static property
        public static readonly string Infinity = "∞";

        /// <summary>
        /// Sets the lowest scale mark, and it is also the divisor in the tick-position formula in
        /// ResizeControl.
        /// </summary>
        public static readonly double MutedB = -144;

		// local variable
		#region local variable
		private bool isChanging = false;
		/// <summary>
		/// isChanging and isScrolling lock a drag into one mode until release.
		/// </summary>
		private bool isScrolling = false;
		private Point scrollPosition = Point.Empty;
		private Point mouseLocation = Point.Empty;
		private Rectangle toggleArea = Rectangle.Empty;
		private Rectangle faderArea = Rectangle.Empty;
        private RectangleF labelArea = RectangleF.Empty;
		/// <summary>
		/// The default ticks run from 0 dB down to MutedB. ScaleDbMaximum replaces this list when
		/// set to 0 or 10.
		/// </summary>
		private List<ScaleMeter> scaleMeters = new List<ScaleMeter> { new ScaleMeter(0), new ScaleMeter(-5), new ScaleMeter(-10), new ScaleMeter(-20), new ScaleMeter(-30), new ScaleMeter(-40), 
            new ScaleMeter(-50), new ScaleMeter(-60), new ScaleMeter(MutedB) };
		private Size brickSize = Size.Empty;
		/// <summary>
		/// Length of the knob along the axis in pixels, and also the total track inset at both
		/// ends.
		/// </summary>
		private int brick = 40;
		private SliderOrientation direction = SliderOrientation.Vertical;
		private int border = 2;
		private byte alphaForecolor = 127;
		private int sliderThickness = 10;
		private double dbMin = MutedB;
		private double dbMax = 0;
		private int min = 0;
		private int max = 100;
		private int fader = 0;
		#endregion
		#region special local variable
		private PointF pntBrick = PointF.Empty;
        private string label = string.Empty;
        private Color labelColor = Color.Black;
		private Color parentColor = Color.Black;
		#endregion

		// property
		#region Fader property
		[Category("Fader")]
		[Description("Gets or sets the fader direction.")]
		public SliderOrientation Direction
		{
			get { return direction; }
			set
			{
				if(direction == value) return;
				direction = value;
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader border size value.")]
		public int Border
		{
			get { return border; }
			set
			{
				if(border == value) return;
				if(value < 0) return;
				// A border more than half the height or width is rejected without a change, as is
				// a negative one.
				if(value > this.Height / 2 | value > this.Width / 2) return;
				border = value;
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader forecolor alpha value.")]
		public byte AlphaForecolor
		{
			get { return alphaForecolor; }
			set
			{
				if(alphaForecolor == value) return;
				alphaForecolor = value;
                // Only color alpha changes, but the setter still relayouts before repainting.
                ResizeControl();
                this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader thickness value.")]
		public int SliderThickness
		{
			get { return sliderThickness; }
			set
			{
				if(sliderThickness == value) return;
				// Values below 1 are ignored, which keeps the corner radii at zero or above.
				if(value < 1) return;
				sliderThickness = value;
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader scale DB minimum value.")]
		public double ScaleDbMinimum
		{
			get { return dbMin; }
			set
			{
				if(dbMin == value) return;
				// The dB minimum is held at or below dbMax; a larger value is stored as dbMax.
				if(value > dbMax) dbMin = dbMax; else dbMin = value;
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader scale DB maximum value.")]
		public double ScaleDbMaximum
		{
			get { return dbMax; }
			set
			{
				if(dbMax == value) return;
				if(value < dbMin) dbMax = dbMin; else dbMax = value;
				// Only the values 0 and 10 rebuild the tick list. For any other maximum the
				// current ticks stay as they were.
				if(dbMax == 0)
					scaleMeters = new List<ScaleMeter> { new ScaleMeter(dbMax), new ScaleMeter(-5), new ScaleMeter(-10), new ScaleMeter(-20), 
                        new ScaleMeter(-30), new ScaleMeter(-40), new ScaleMeter(-50), new ScaleMeter(-60), new ScaleMeter(MutedB) };
				else if(dbMax == 10)
					scaleMeters = new List<ScaleMeter> { new ScaleMeter(dbMax), new ScaleMeter(0), new ScaleMeter(-10), new ScaleMeter(-20), 
                        new ScaleMeter(-30), new ScaleMeter(-40), new ScaleMeter(-50), new ScaleMeter(-60), new ScaleMeter(MutedB) };
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader minimum value.")]
		public int Minimum
		{
			get { return min; }
			set
			{
				if(min == value) return;
				// Minimum cannot pass max. The current value is not clamped here; it is clamped
				// the next time SetValue runs.
				if(value > max) min = max; else min = value;
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader maximum value.")]
		public int Maximum
		{
			get { return max; }
			set
			{
				if(max == value) return;
				// Maximum cannot go below min, so a zero range is possible, and drags and layout
				// then stop early.
				if(value < min) max = min; else max = value;
				ResizeControl();
				this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader values.")]
		public virtual int Value
		{
			get { return fader; }
			set
			{
				// Setting the value from code is ignored while a press or drag is in progress, so
				// the user's drag is not overwritten.
				if(!mouseLocation.IsEmpty) return;
				SetValue(value);
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader label value.")]
		public string Label
		{
			get { return label; }
			set
			{
				// The ordinal comparison treats null and empty as different, so each still
				// triggers a repaint.
				if(String.Compare(label, value) == 0) return;
				label = value;
                this.Invalidate();
			}
		}

		[Category("Fader")]
		[Description("Gets or sets the fader label color.")]
		public Color LabelColor
		{
			get { return labelColor; }
			set
			{
				if(labelColor == value) return;
				labelColor = value;
				this.Invalidate();
			}
		}
		#endregion

		#region Design Property
		[Category("Design")]
		[Description("Gets or sets the alternative color.")]
		public Color AlternativeColor
		{
			// The alternative color shares storage with BackColor, which fills the track.
			get { return BackColor; }
			set
			{
				if(BackColor == value) return;
				BackColor = value;
				this.Invalidate();
			}
		}

		[Category("Design")]
		[Description("Gets or sets the parent button color.")]
		public Color ParentColor
		{
			get { return parentColor; }
			set
			{
				if(parentColor == value) return;
				parentColor = value;
                this.Invalidate();
			}
		}
		#endregion
	}
	#endregion
	#region Fader Designer
	/// <summary>
	/// Hides properties that do not affect this fader's drawing from the designer's property grid.
	/// </summary>
	internal class FaderDesigner : ControlDesigner
	{
		protected override void PostFilterProperties(IDictionary properties)
		{
			base.PostFilterProperties(properties);
			properties.Remove("AutoSize");
			properties.Remove("AutoSizeMode");
			properties.Remove("AutoScroll");
			properties.Remove("AutoScrollMagin");
			properties.Remove("AutoScrollMinSize");
			properties.Remove("AutoValidate");
			properties.Remove("BackgroundImage");
			properties.Remove("BackgroundImageLayout");
			properties.Remove("BorderStyle");
			properties.Remove("Margin");
			properties.Remove("MinimumSize");
			properties.Remove("Padding");
			properties.Remove("Text");
			base.PreFilterProperties(properties);
		}
	}
	#endregion
}

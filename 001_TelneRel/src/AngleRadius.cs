/*
 * Draws a circular dial with either an angle needle or an altitude marker, and converts mouse
 * positions back into those values. Resize must run before Draw, because Draw does nothing while
 * drawRegion is still empty. Resize also fixes the origin that Draw, FindAngle and FindAltitude
 * all share. Angles run counterclockwise from the positive X axis with screen Y flipped, so 90
 * points straight up. Altitude 90 sits on the origin and 0 on the rim. The static helpers do the
 * degree, point and distance math in both directions.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace TelneRel {
	public class AngleRadius {
		private int angle = 0,
					altitude = 90;
		private Rectangle drawRegion;
		private Point origin;

		public Color Outline { get; set; }

		public Color Fill { get; set; }

		public int Angle {
			get { return angle; }

			// Any int is stored without a range check; Draw feeds it straight to sine and cosine,
			// so 450 draws like 90.
			set {
				if (angle == value)
					return;

				angle = value;
			}
		}

		public int Altitude {
			get { return altitude; }

			// Also unchecked: a value above 90 makes r negative in Draw, which puts the marker on
			// the opposite side of the origin.
			set {
				if (altitude == value)
					return;

				altitude = value;
			}
		}

		public bool AltitudeMode { get; set; }

		public AngleRadius() {
			Outline = Color.FromArgb(86, 103, 141);
			Fill = Color.Black;
		}

		/// <summary>
		/// Shrinks the region by 2 pixels on each side. The origin is half the shrunk size plus
		/// that 2-pixel offset, measured from the control's top-left corner, so a 108x108 region
		/// gives a 104x104 circle centred at (54, 54).
		/// </summary>
		private void setDrawRegion(Rectangle dRegion) {
			drawRegion = dRegion;
			drawRegion.X += 2;
			drawRegion.Y += 2;
			drawRegion.Width -= 4;
			drawRegion.Height -= 4;

			int globalOffset = 2;

			origin = new Point(drawRegion.Width / 2 + globalOffset,
								drawRegion.Height / 2 + globalOffset);
		}

		public void Draw(Graphics g) {
			if (g == null)
				return;

			if (drawRegion.IsEmpty)
				return;

			using (Pen p = new Pen(Outline, 2)) {
				// A 3x3 square centred on the origin; it is filled after either mode, so it always
				// draws on top.
				Rectangle center = new Rectangle(origin.X - 1, origin.Y - 1, 3, 3);

				if (AltitudeMode) {
					// Marker distance from the origin. With origin.X 52 and altitude 45, r = 52 *
					// 45 / 90 = 26. Altitude 90 puts the marker on the origin.
					float r = origin.X * (90f - altitude) / 90f;
					PointF angLoc = DegreesToPointF(angle, r, origin);
					// A one-pixel square at the marker position, surrounded by the four ticks
					// drawn below.
					Rectangle altLoc = new Rectangle((int)angLoc.X, (int)angLoc.Y, 1, 1);

					g.SmoothingMode = SmoothingMode.AntiAlias;
					g.DrawEllipse(p, drawRegion);
					g.SmoothingMode = SmoothingMode.HighSpeed;

					using (SolidBrush b = new SolidBrush(Fill))
						g.FillRectangle(b, altLoc);

					// Each tick runs from 3 to 2 pixels from the marker on one side, leaving a
					// one-pixel gap around it. The checks clamp the tick ends to 0 and to
					// drawRegion.Right and Bottom when the marker lies near the rim.
					int dLeft = altLoc.X - 3, left = altLoc.X - 2,
						dRight = altLoc.X + 2, right = altLoc.X + 3,
						dTop = altLoc.Y - 3, top = altLoc.Y - 2,
						dBottom = altLoc.Y + 2, bottom = altLoc.Y + 3;

					if (dLeft < 0)
						dLeft = 0;

					if (left < 0)
						left = 0;

					if (dRight > drawRegion.Right)
						dRight = drawRegion.Right;

					if (right > drawRegion.Right)
						right = drawRegion.Right;

					if (dTop < 0)
						dTop = 0;

					if (top < 0)
						top = 0;

					if (dBottom > drawRegion.Bottom)
						dBottom = drawRegion.Bottom;

					if (bottom > drawRegion.Bottom)
						bottom = drawRegion.Bottom;

					using (Pen md = new Pen(Fill))
						g.DrawLine(md, dLeft, altLoc.Y, left, altLoc.Y);

					using (Pen md = new Pen(Fill))
						g.DrawLine(md, dRight, altLoc.Y, right, altLoc.Y);

					using (Pen md = new Pen(Fill))
						g.DrawLine(md, altLoc.X, dTop, altLoc.X, top);

					using (Pen md = new Pen(Fill))
						g.DrawLine(md, altLoc.X, dBottom, altLoc.X, bottom);
				}
				else {
					// The needle length is origin.X - 2, so it stops just inside the outline: with
					// origin.X 54 and angle 0 the end is (106, 54).
					PointF edge = DegreesToPointF(angle, origin.X - 2, origin);

					g.SmoothingMode = SmoothingMode.AntiAlias;
					g.DrawEllipse(p, drawRegion);

					using (Pen md = new Pen(Fill))
						g.DrawLine(md, origin, edge);

					g.SmoothingMode = SmoothingMode.HighSpeed;
				}

				using (SolidBrush b = new SolidBrush(Fill))
					g.FillRectangle(b, center);
			}
		}

		public int FindAngle(PointF mouseXY) {
			// The cast truncates toward zero, so results fall between -180 and 180.
			return (int)PointToDegrees(mouseXY, origin);
		}

		public int FindAltitude(Point mouseXY) {
			// Inverts the marker distance used in Draw: with origin.X 52 and a click 26 pixels
			// out, alt = 90 - 45 = 45. Clicks beyond the rim give negative values, which are
			// clamped to 0.
			float dist = PointToDistance(mouseXY, origin);
			int alt = 90 - (int)(90 * (dist / origin.X));

			if (alt < 0)
				alt = 0;

			return alt;
		}

		public void Resize(Rectangle dRegion) {
			setDrawRegion(dRegion);
		}

		// finds the distance between two sets of coordinates
		public static float PointToDistance(PointF point1, PointF point2) {
			return (float)Math.Sqrt(Math.Pow(point1.X - point2.X, 2) + Math.Pow(point1.Y - point2.Y, 2));
		}

		public static float PointToDistance(PointF point) {
			// Distance of the point from (0, 0).
			return PointToDistance(point, PointF.Empty);
		}

		// the X and Y points on the perimeter of a circle which relates to the degrees asked of,
		// radius and origin of the circle
		public static PointF DegreesToPointF(float degrees, float radius, PointF origin) {
			PointF point = new PointF();
			// Sine of the negated angle flips Y for screen coordinates: 90 degrees with radius 10
			// around (0, 0) gives (0, -10), above the origin.
			double dx = degrees * (Math.PI / 180.0);

			point.X = (float)Math.Cos(dx) * radius + origin.X;
			point.Y = (float)Math.Sin(-dx) * radius + origin.Y;

			return point;
		}

		public static PointF DegreesToPointF(float degrees, float radius) {
			return DegreesToPointF(degrees, radius, PointF.Empty);
		}

		// the X and Y points on the perimeter of a circle which relates to the degrees asked of,
		// radius and origin of the circle
		public static PointF DegreesToPoint(float degrees, float radius, PointF origin) {
			PointF point = new PointF();
			// Same arithmetic as DegreesToPointF, so both return identical points.
			double dx = degrees * (Math.PI / 180.0);

			point.X = (float)Math.Cos(dx) * radius + origin.X;
			point.Y = (float)Math.Sin(-dx) * radius + origin.Y;

			return point;
		}

		public static PointF DegreesToPoint(float degrees, float radius) {
			return DegreesToPoint(degrees, radius, PointF.Empty);
		}

		// converts xy coords to degrees
		public static float PointToDegrees(PointF xy, PointF origin) {
			// Each quadrant takes the arctangent against the vertical and turns it into a
			// counterclockwise angle, giving 0 to 180 above the origin and 180 to 360 below it. A
			// point level with the origin and to its right divides by zero to infinity, which
			// gives 360 here.
			double xr = 0;

			if (xy.Y < origin.Y) {
				if (xy.X >= origin.X) {
					xr = (xy.X - origin.X) / (origin.Y - xy.Y);
					xr = Math.Atan(xr);
					xr = 90.0 - xr * (180.0 / Math.PI);
				}
				else if (xy.X < origin.X) {
					xr = (origin.X - xy.X) / (origin.Y - xy.Y);
					xr = Math.Atan(-xr);
					xr = 90.0 - xr * (180.0 / Math.PI);
				}
			}
			else if (xy.Y >= origin.Y) {
				if (xy.X >= origin.X) {
					xr = (xy.X - origin.X) / (xy.Y - origin.Y);
					xr = Math.Atan(-xr);
					xr = 270.0 - xr * (180.0 / Math.PI);
				}
				else if (xy.X < origin.X) {
					xr = (origin.X - xy.X) / (xy.Y - origin.Y);
					xr = Math.Atan(xr);
					xr = 270.0 - xr * (180.0 / Math.PI);
				}
			}

			// Wraps the lower half into negatives, so 270 (straight down) becomes -90 and 360
			// becomes 0.
			if (xr > 180)
				xr -= 360;

			return (float)xr;
		}

		public static float PointToDegrees(PointF xy) {
			// Angle of xy around (0, 0).
			return PointToDegrees(xy, PointF.Empty);
		}
	}
}

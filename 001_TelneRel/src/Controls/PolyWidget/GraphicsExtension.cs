/*
 * Extension methods on Graphics that build closed GraphicsPath outlines for rounded rectangles.
 * The four-corner overload delegates to the flagged version. That version returns a plain
 * rectangle when the radius is zero or less, and a capsule when the radius reaches half the
 * shorter side. Otherwise it walks the corners clockwise from the top left. It adds a quarter arc
 * for each selected corner and a zero-length line at each unselected corner point, so the closed
 * figure joins them with straight edges. The Graphics argument is never read.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace TelneRel.Controls.PolyWidget
{
    internal static class GraphicsExtension
    {
        /// <summary>
        /// Generates a path of all radiused corners
        /// </summary>
        public static GraphicsPath GenerateRoundedRectangle(this Graphics graphics, RectangleF rectangle, float radius)
        {
            // All four flags are set, so every corner is rounded.
            return GenerateRoundedRectangle(graphics, rectangle, radius,
                PWEnums.Corners.TopLeft | PWEnums.Corners.BottomLeft | PWEnums.Corners.TopRight | PWEnums.Corners.BottomRight);
        }
        /// <summary>
        /// Generates a path of selected radiused corners
        /// </summary>
        public static GraphicsPath GenerateRoundedRectangle(this Graphics graphics, RectangleF rectangle, float radius, PWEnums.Corners corners)
        {
            GraphicsPath path = new GraphicsPath();
            if (radius <= 0.0F)
            {
                path.AddRectangle(rectangle);
                path.CloseFigure();
                return path;
            }
            // At half the shorter side, neighbouring arcs would meet or overlap, so a capsule is
            // built instead; for a 100x40 rectangle, any radius of 20 or more gives a horizontal
            // capsule.
            if (radius >= (Math.Min(rectangle.Width, rectangle.Height)) / 2.0) return GenerateCapsule(graphics, rectangle);
            // Each arc is drawn inside a square whose side is twice the radius; radius 5 gives a
            // 10x10 box.
            float diameter = radius * 2.0F;
            SizeF SSize = new SizeF(diameter, diameter);
            // The arc box starts at the top-left corner and is moved for each later corner.
            RectangleF baseCornerArc = new RectangleF(rectangle.Location, SSize);

            if ((corners & PWEnums.Corners.TopLeft) == PWEnums.Corners.TopLeft)
            {
                // GDI+ angles run clockwise from the positive x-axis, so 180 plus 90 sweeps from
                // the left side up to the top.
                path.AddArc(baseCornerArc, 180, 90);
            }
            else
            {
                // This zero-length line pins the sharp corner point, so the edges on either side
                // meet exactly there.
                path.AddLine(baseCornerArc.X, baseCornerArc.Y, baseCornerArc.X, baseCornerArc.Y);
            }
            if ((corners & PWEnums.Corners.TopRight) == PWEnums.Corners.TopRight)
            {
                // The box is moved flush against the right edge; the sweep from 270 to 360 runs
                // from the top round to the right side.
                baseCornerArc.X = rectangle.Right - diameter;
                baseCornerArc.Y = rectangle.Top;
                path.AddArc(baseCornerArc, 270, 90);
            }
            else
            {
                baseCornerArc.X = rectangle.Right;
                baseCornerArc.Y = rectangle.Top;
                path.AddLine(baseCornerArc.X, baseCornerArc.Y, baseCornerArc.X, baseCornerArc.Y);
            }
            if ((corners & PWEnums.Corners.BottomRight) == PWEnums.Corners.BottomRight)
            {
                baseCornerArc.X = rectangle.Right - diameter;
                baseCornerArc.Y = rectangle.Bottom - diameter;
                // The sweep from 0 to 90 goes from the right side down to the bottom.
                path.AddArc(baseCornerArc, 0, 90);
            }
            else
            {
                baseCornerArc.X = rectangle.Right;
                baseCornerArc.Y = rectangle.Bottom;
                path.AddLine(baseCornerArc.X, baseCornerArc.Y, baseCornerArc.X, baseCornerArc.Y);
            }
            if ((corners & PWEnums.Corners.BottomLeft) == PWEnums.Corners.BottomLeft)
            {
                baseCornerArc.X = rectangle.Left;
                baseCornerArc.Y = rectangle.Bottom - diameter;
                // The sweep from 90 to 180 runs from the bottom to the left side and ends where
                // the top-left arc began.
                path.AddArc(baseCornerArc, 90, 90);
            }
            else
            {
                baseCornerArc.X = rectangle.Left;
                baseCornerArc.Y = rectangle.Bottom;
                path.AddLine(baseCornerArc.X, baseCornerArc.Y, baseCornerArc.X, baseCornerArc.Y);
            }

            // Closing the figure adds the final left edge back to the start point.
            path.CloseFigure();
            return path;
        }

        /// <summary>
        /// Generates a graphics path with the shape of a capsule
        /// </summary>
        /// <param name="graphics">graphics to extend</param>
        /// <param name="baseRect">base rectangle for the figure</param>
        /// <returns>path of the capsule inside the rectangle</returns>
        private static GraphicsPath GenerateCapsule(this Graphics graphics, RectangleF baseRect)
        {
            float diameter;
            RectangleF arc;
            GraphicsPath path = new GraphicsPath();
            try
            {
                // The longer side sets the orientation and the shorter side becomes the diameter
                // of both end caps; equal sides produce a circle.
                if (baseRect.Width > baseRect.Height)
                {
                    // Horizontal capsule 
                    diameter = baseRect.Height;
                    // A height of zero or less adds no figure, so only CloseFigure runs.
                    if (diameter > 0)
                    {
                        SizeF sizeF = new SizeF(diameter, diameter);
                        arc = new RectangleF(baseRect.Location, sizeF);
                        // The left cap is a half circle from the bottom (90) through the left to
                        // the top. The right cap runs from the top (270) through the right to the
                        // bottom.
                        path.AddArc(arc, 90, 180);
                        arc.X = baseRect.Right - diameter;
                        path.AddArc(arc, 270, 180);
                    }
                }
                else if (baseRect.Width < baseRect.Height)
                {
                    // Vertical capsule
                    diameter = baseRect.Width;
                    if (diameter > 0)
                    {
                        SizeF sizeF = new SizeF(diameter, diameter);
                        arc = new RectangleF(baseRect.Location, sizeF);
                        // The top cap runs from the left (180) over to the right. The bottom cap
                        // runs from the right (0) round to the left.
                        path.AddArc(arc, 180, 180);
                        arc.Y = baseRect.Bottom - diameter;
                        path.AddArc(arc, 0, 180);
                    }
                }
                else path.AddEllipse(baseRect);
            }
            catch
            {
                // If adding the arcs throws any exception, an ellipse filling the rectangle is
                // used instead.
                path.AddEllipse(baseRect);
            }
            finally
            {
                // This runs in both the normal and the fallback case and closes whatever was
                // added.
                path.CloseFigure();
            }
            return path;
        }
    }
}

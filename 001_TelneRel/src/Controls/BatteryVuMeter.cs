/*
 * Draws a battery-style level meter: a bordered, optionally rounded outline filled with a row of
 * equal segments whose count is proportional to Value within Minimum..Maximum. Every property
 * setter ignores an unchanged value, clamps the new one into its allowed range and calls
 * Invalidate, so OnPaint runs again with the new state. OnPaint picks colours from IsEmpty and
 * IsLow, sizes the border from the control size, then lays out the segments; RoundedRect supplies
 * the outline path. Direction decides along which axis the segments are placed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    public class BatteryVuMeter : UserControl
    {
        private Color borderColor = Color.White;
        private Color fullColor = Color.Green;
        private Color emptyColor = Color.Red;

        private int ticks = 10;
        private int borderRadius = 0;

        private double min = 0;
        private double max = 100;
        private double current = 100;
        /// <summary>
        /// Threshold at or below which the filled segments switch to EmptyColor; see IsLow.
        /// </summary>
        private double low = 10;

        private ENUM_ORIENTATION direction = ENUM_ORIENTATION.Vertical;

        public Color BorderColor
        {
            get
            {
                return borderColor;
            }

            set
            {
                if (borderColor == value)
                    return;

                borderColor = value;

                this.Invalidate();
            }
        }

        public Color FullColor
        {
            get
            {
                return fullColor;
            }

            set
            {
                if(fullColor == value)
                    return;

                fullColor = value;

                this.Invalidate();
            }
        }

        public Color EmptyColor
        {
            get
            {
                return emptyColor;
            }

            set
            {
                if(emptyColor == value)
                    return;

                emptyColor = value;

                this.Invalidate();
            }
        }

        public int Ticks
        {
            get
            {
                return ticks;
            }

            set
            {
                if(ticks == value)
                    return;

                // Zero or negative counts become 1, so OnPaint never divides by a zero segment
                // count.
                if(value > 0)
                    ticks = value;
                else
                    ticks = 1;

                this.Invalidate();
            }
        }

        public int BorderRadius
        {
            get
            {
                return borderRadius;
            }

            set
            {
                if(borderRadius == value)
                    return;

                if(value < 0)
                    borderRadius = 0;
                else
                    borderRadius = value;

                this.Invalidate();
            }
        }

        public double Minimum
        {
            get
            {
                return min;
            }

            set
            {
                if(min == value)
                    return;

                // Minimum is capped at Maximum; Value and Low are not re-clamped here, so they can
                // sit outside the new range until set again.
                if(value > max)
                    min = max;
                else
                    min = value;

                this.Invalidate();
            }
        }

        public double Maximum
        {
            get
            {
                return max;
            }

            set
            {
                if(max == value)
                    return;

                // Mirror rule: Maximum is never stored below Minimum.
                if(value < min)
                    max = min;
                else
                    max = value;

                this.Invalidate();
            }
        }

        public double Value
        {
            get
            {
                return current;
            }

            set
            {
                if(current == value)
                    return;

                // Out-of-range input is clamped rather than rejected, e.g. with a 0..100 range a
                // value of 130 is stored as 100.
                if(value < min)
                    current = min;
                else if(value > max)
                    current = max;
                else
                    current = value;

                this.Invalidate();
            }
        }

        public double Low
        {
            get
            {
                return low;
            }

            set
            {
                if(low == value)
                    return;

                if(value < min)
                    low = min;
                else if(value > max)
                    low = max;
                else
                    low = value;

                this.Invalidate();
            }
        }

        public ENUM_ORIENTATION Direction
        {
            get
            {
                return direction;
            }

            set
            {
                if(direction == value)
                    return;

                direction = value;

                this.Invalidate();
            }
        }

        public BatteryVuMeter()
        {
            // Double buffering lets the repaint triggered by each setter draw off-screen, avoiding
            // flicker.
            this.DoubleBuffered = true;
        }

        public bool IsEmpty()
        {
            return (current <= min);
        }

        public bool IsLow()
        {
            return (current <= low);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if(e == null || e.Graphics == null)
                return;

            GraphicsState old = null;

            try
            {
                // The saved state is restored in the finally block, so the smoothing settings
                // below do not carry over to other painting on this Graphics.
                old = e.Graphics.Save();

                RectangleF clip = this.ClientRectangle;

                e.Graphics.TextRenderingHint = TextRenderingHint.AntiAlias;
                e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                e.Graphics.CompositingQuality = CompositingQuality.HighQuality;

                bool empty = IsEmpty();
                // An empty meter draws its outline in EmptyColor and no segments.
                Color borderColor = empty ? emptyColor : this.borderColor;

                // Border width is one 25th of the client height in Vertical mode or of the width
                // otherwise, e.g. a height of 100 gives 4.
                float thick = direction == ENUM_ORIENTATION.Vertical ? clip.Height / 25 : clip.Width / 25;
                
                // Only a zero-sized client area yields 0 here; the floor of 1 keeps the pen width
                // positive.
                if(thick <= 0)
                    thick = 1;

                using(GraphicsPath gp = RoundedRect(clip, borderRadius))
                using(Pen pen = new Pen(borderColor, thick))
                {
                    e.Graphics.DrawPath(pen, gp);
                }

                if(!empty)
                {
                    Color fillColor = IsLow() ? emptyColor : this.fullColor;

                    List<RectangleF> fills = new List<RectangleF>();

                    // Segment length along the layout axis: the client length minus a 2-pixel
                    // margin and one border-width gap per tick, shared equally; in Vertical mode
                    // that axis is the width. E.g. width 200, thick 4 and 10 ticks give
                    // (200-2-40)/10 = 15.8.
                    float linearSize = direction == ENUM_ORIENTATION.Vertical ? (clip.Width - 2 - (thick*ticks))/ticks : (clip.Height -2 - (thick * ticks)) / ticks;

                    // The filled count truncates toward zero: with 0..100, Value 45 and 10 ticks,
                    // 0.45*10 = 4.5 gives 4 segments. Because this block runs only when Value is
                    // above Minimum, a zero range does not reach this division.
                    int level = (int)(((current - min) / (max - min)) * ticks);

                    // The first segment starts one border width in from the edge, and each next
                    // one steps by its length plus a border-width gap.
                    float position = thick;
                    
                    int continuous = (int)Math.Ceiling(thick);

                    for(int i = 0; i < level; i++)
                    {
                        if(direction == ENUM_ORIENTATION.Vertical)
                        {
                            // Vertical mode places the bars side by side along X, each inset two
                            // border widths from the top and bottom.
                            fills.Add(new RectangleF(position, thick * 2, linearSize, clip.Height - 1 - (thick * 4)));
                        }
                        else
                        {
                            // Horizontal mode stacks the bars along Y from the top, inset the same
                            // way from the left and right.
                            fills.Add(new RectangleF(thick * 2, position, clip.Width - 1 - (thick * 4),linearSize));
                        }

                        position += linearSize + thick;
                    }

                    // All rectangles are collected first and then filled with a single brush.
                    using(SolidBrush brush = new SolidBrush(fillColor))
                    {
                        foreach(RectangleF r in fills)
                            e.Graphics.FillRectangle(brush, r);
                    }

                    fills = null;
                }
            }
            catch
            {
                // Any drawing exception falls back to the base painting instead of propagating out
                // of the paint handler.
                base.OnPaint(e);
            }
            finally
            {
                if(old != null)
                    e.Graphics.Restore(old);
            }
        }

        public static GraphicsPath RoundedRect(RectangleF bounds, int radius)
        {
            // The arc rectangle is a diameter-sized square that is moved to each corner in turn.
            int diameter = radius * 2;
            Size size = new Size(diameter, diameter);
            RectangleF arc = new RectangleF(bounds.Location, size);
            GraphicsPath path = new GraphicsPath();


            if (radius == 0)
            {
                // Radius 0 gives a plain rectangle one pixel smaller in width and height, matching
                // the -1 offsets used for the rounded corners.
                path.AddRectangle(new RectangleF(bounds.X,bounds.Y, bounds.Width - 1, bounds.Height - 1));
                return path;
            }

            // Corners are added clockwise from top-left (180°) through top-right, bottom-right and
            // bottom-left; GraphicsPath joins consecutive arcs with straight edges, and
            // CloseFigure adds the left edge.
            path.AddArc(arc, 180, 90);

            // The -1 keeps the right and bottom arcs inside the bounds rectangle.
            arc.X = (bounds.Right - 1) - diameter;
            path.AddArc(arc, 270, 90);

            arc.Y = bounds.Bottom - 1 - diameter;
            path.AddArc(arc, 0, 90);

            arc.X = bounds.Left;
            path.AddArc(arc, 90, 90);

            path.CloseFigure();

            return path;
        }
    }
}

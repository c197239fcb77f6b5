/*
 * Draws a scroll-bar style control, built on Slider, that holds a single value and shows it as a
 * rounded block on a track. ResizeControl turns Values[0], Minimum, Maximum, BarSize, Border, Gap
 * and Direction into the block's size and position, cached in brickSize and brickLocation. OnPaint
 * then draws an optional rounded border and the block from that cached layout. Layout is
 * recomputed on resize, on every mouse move and when Value or BarSize changes. SetValue clamps
 * incoming values so the block's far edge stays inside the track. ScrollDesigner hides a fixed
 * list of property names from the designer's property grid.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Windows.Forms;

namespace TelneRel.Controls.Oxygen
{
    [Serializable, Designer(typeof(ScrollDesigner))]
    [ToolboxBitmap(typeof(HScrollBar)), DefaultEvent("ValueChanged"), DefaultProperty("Name")]
    public class Scroll : Slider
    {

        /// <summary>
        /// Length of the block in value units. On screen the block takes barSize divided by the
        /// full Maximum-Minimum range of the track length.
        /// </summary>
        private int barSize = 10;

        [Category("Scroll"), Description("Gets or sets the fader label value.")]
        public int BarSize
        {
            get { return barSize; }
            // The new size is clamped to 0 through the range, then the layout is recomputed and
            // the control repainted. Example: Minimum 0, Maximum 50 and a requested 80 give a
            // stored 50.
            set
            {
                if (barSize == value) return;
                var range = Math.Abs(Maximum - Minimum);
                if (value < 0) value = 0;
                if (value > range) value = range;
                barSize = value;
                ResizeControl();
                Invalidate();
            }
        }

        [Category("Scroll"), Description("Gets or sets the fader value.")]
        public int Value
        {
            get { return Values[0]; }
            // Replaces Values with a one-element array and recomputes the block position. It does
            // nothing when Values is empty or already holds the same first value.
            set
            {
                if (Values == null || Values.Length < 1) return;
                if (Values[0] == value) return;
                Values = new int[] { value };
                ResizeControl();
            }
        }

        private Rectangle toggleArea = Rectangle.Empty;
        private Point brickLocation = Point.Empty;

        /// <summary>
        /// Starts at Minimum with a single-entry Values array, which ResizeControl and Value both
        /// read as element 0.
        /// </summary>
        public Scroll()
        {
            Values = new int[] { Minimum };
            barSize = 10;
            toggleArea = Rectangle.Empty;
            brickLocation = Point.Empty;
        }

        /// <summary>
        /// Saving the Graphics state and restoring it in finally keeps the quality settings below
        /// from carrying over into later drawing on the same surface. The corner diameter passed to
        /// both drawing helpers is 2.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            GraphicsState gs = g.Save();
            try
            {
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                g.InterpolationMode = InterpolationMode.HighQualityBilinear;
                g.CompositingQuality = CompositingQuality.HighQuality;
                g.PixelOffsetMode = PixelOffsetMode.HighQuality;
                g.SmoothingMode = SmoothingMode.AntiAlias;
                if (Border > 0) DrawBackgroundBorder(ref g, 2);
                DrawBrick(ref g, 2);
            }
            finally { if (g != null && gs != null) g.Restore(gs); }
            g = null; gs = null;
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            ResizeControl();
        }

        /// <summary>
        /// Recomputes the block from the current value and repaints on every mouse move.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            ResizeControl();
            Invalidate();
        }

        /// <summary>
        /// Only index 0 is accepted. An empty range or a BarSize at least as large as the range
        /// leaves the value unchanged. Values below Minimum are dropped rather than clamped, while
        /// values past the top are pulled down.
        /// </summary>
        protected override void SetValue(int index, int value)
        {
            if (index != 0) return;
            if (Maximum == Minimum) return;
            // The highest allowed value is Minimum plus the range minus the bar size, so the block's far edge
            // stops at the end of the track. Example: Minimum 0, Maximum 100, BarSize 10 gives
            // values up to 90.
            int v = Math.Abs(Maximum - Minimum) - barSize;
            if (!(v > 0)) return;
            if (value < Minimum) return;
            if (value > Minimum + v) value = Minimum + v;
            base.SetValue(index, value);
        }

        /// <summary>
        /// Returns before touching the block when Values is empty or the range is zero, so
        /// brickSize and brickLocation keep their previous layout in those cases.
        /// </summary>
        private void ResizeControl()
        {
            if (Values == null || Values.Length == 0) return;

            toggleArea = (Direction == SliderOrientation.Horizontal) ?
                new Rectangle(0, 0, this.Width, this.Height) :
                new Rectangle(0, 0, this.Width, this.Height);

            // Inner extent with the border removed from both sides. Example: Width 200 and Border
            // 1 give w 198.
            int w = (int)Math.Ceiling((double)(this.Width - Border * 2));
            int h = (int)Math.Ceiling((double)(this.Height - Border * 2));
            if (Maximum == Minimum) return;
            int range = Math.Abs(Maximum - Minimum);

            // The block length is the inner extent scaled by barSize over the range, truncated.
            // Example: w 198, barSize 10 and range 100 give 19.8, stored as 19. The cross size is
            // reduced by twice Gap plus one.
            brickSize = (Direction == SliderOrientation.Horizontal) ?
                new Size((int)((double)w * 1 * barSize / range), h - (int)Math.Ceiling((double)(Gap * 2)) - 1) :
                new Size(w - (int)Math.Ceiling((double)(Gap * 2) - 1), (int)((double)h * 1 * barSize / range));

            brickLocation = Point.Empty;
            int offsetX = (Direction == SliderOrientation.Horizontal) ? 0 : Border;
            int offsetY = (Direction == SliderOrientation.Horizontal) ? Border : 0;

            int value = Values[0];
            int posX = 0;

            // Horizontal position is the value's fraction of the range times the full Width, not
            // the inner width. Example: value 45, Minimum 0, Maximum 100 and Width 200 give x 90.
            posX = (Direction == SliderOrientation.Horizontal) ?
                (int)(Math.Abs((value - Minimum)) * 1d / Math.Abs(Maximum - Minimum) * this.Width) :
                0;

            if (posX > this.Width) posX = this.Width;

            int posY = 0;
            // Vertically the position is measured up from the bottom, so Minimum puts the block
            // against the bottom edge. Example: Height 100, block height 10 and value at Minimum
            // give posY 90.
            posY = (Direction == SliderOrientation.Horizontal) ? 0 : this.Height - brickSize.Height - (int)(Math.Abs((value - Minimum)) * 1d / Math.Abs(Maximum - Minimum) * this.Height);
            if (posY > this.Height) posY = this.Height;
            // Border and Gap are added only on the cross axis, which centres the block within the
            // track's thickness.
            brickLocation = new Point(posX + offsetX + ((Direction == SliderOrientation.Horizontal) ? 0 : Gap),
                posY + offsetY + ((Direction == SliderOrientation.Horizontal) ? Gap : 0));
        }

        /// <summary>
        /// Strokes a rounded rectangle clockwise from the top-left corner, joining quarter arcs of
        /// diameter size with straight lines. Every coordinate is inset by Border/2 so a pen of
        /// width Border stays inside toggleArea.
        /// </summary>
        private void DrawBackgroundBorder(ref Graphics g, int size)
        {
            if (g == null) return;
            if (!(Border > 0)) return;
            using (Pen p = new Pen(ForeColor, Border))
            {
                g.DrawArc(p, new Rectangle(toggleArea.X + Border / 2, toggleArea.Y + Border / 2, size, size), 180f, 90f);
                g.DrawLine(p, toggleArea.X + size / 2, toggleArea.Y + Border / 2, toggleArea.X + toggleArea.Width - size / 2, toggleArea.Y + Border / 2);
                g.DrawArc(p, new Rectangle(toggleArea.X + toggleArea.Width - size - Border / 2, toggleArea.Y + Border / 2, size, size), 270f, 90f);
                g.DrawLine(p, toggleArea.X + toggleArea.Width - Border / 2, toggleArea.Y + size / 2, toggleArea.X + toggleArea.Width - Border / 2, toggleArea.Y + toggleArea.Height - size / 2 - Border / 2);
                g.DrawArc(p, new Rectangle(toggleArea.X + toggleArea.Width - size - Border / 2, toggleArea.Y + toggleArea.Height - size - Border / 2, size, size), 0f, 90f);
                g.DrawLine(p, toggleArea.X + toggleArea.Width - size / 2, toggleArea.Y + toggleArea.Height - Border / 2, toggleArea.X + size / 2, toggleArea.Y + toggleArea.Height - Border / 2);
                g.DrawArc(p, new Rectangle(toggleArea.X + Border / 2, toggleArea.Y + toggleArea.Height - size - Border / 2, size, size), 90f, 90f);
                g.DrawLine(p, toggleArea.X + Border / 2, toggleArea.Y + toggleArea.Height - size / 2 - Border / 2, toggleArea.X + Border / 2, toggleArea.Y + size / 2);
            }
        }

        /// <summary>
        /// Returns while brickLocation is (0,0), which is its value until ResizeControl has
        /// produced a layout. Otherwise it fills the same clockwise rounded outline as the border,
        /// sized to brickSize, with a half-pixel shift on the cross axis. With size 2, size/2 is 1
        /// in integer division.
        /// </summary>
        private void DrawBrick(ref Graphics g, int size)
        {
            if (g == null) return;
            if (brickLocation.IsEmpty) return;

            float left = brickLocation.X + ((Direction == SliderOrientation.Horizontal) ? 0f : 0.5f);
            float top = brickLocation.Y + ((Direction == SliderOrientation.Horizontal) ? 0.5f : 0f);

            using (GraphicsPath g1 = new GraphicsPath())
            {
                g1.AddArc(new RectangleF(left, top, size, size), 180f, 90f);
                g1.AddLine(left + size / 2, top, left + brickSize.Width - size / 2, top);
                g1.AddArc(new RectangleF(left + brickSize.Width - size, top, size, size), 270f, 90f);
                g1.AddLine(left + brickSize.Width, top + size / 2, left + brickSize.Width, top + brickSize.Height - size / 2);
                g1.AddArc(new RectangleF(left + brickSize.Width - size, top + brickSize.Height - size, size, size), 0f, 90f);
                g1.AddLine(left + brickSize.Width - size / 2, top + brickSize.Height, left + size / 2, top + brickSize.Height);
                g1.AddArc(new RectangleF(left, top + brickSize.Height - size, size, size), 90f, 90f);
                g1.AddLine(left, top + brickSize.Height - size / 2, left, top + size / 2);

                using (SolidBrush sb = new SolidBrush(ForeColor))
                {
                    g.FillPath(sb, g1);
                }
            }

        }
    }

    /// <summary>
    /// Strips the listed property names from the set the designer shows for Scroll.
    /// </summary>
    internal class ScrollDesigner : System.Windows.Forms.Design.ControlDesigner
    {
        protected override void PostFilterProperties(System.Collections.IDictionary properties)
        {
            base.PostFilterProperties(properties);
            properties.Remove("AlphaForecolor");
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
            properties.Remove("ShadowOffset");
            properties.Remove("SliderThickness");
            properties.Remove("Padding");
            properties.Remove("Text");
            properties.Remove("Values");
            base.PreFilterProperties(properties);
        }
    }

}

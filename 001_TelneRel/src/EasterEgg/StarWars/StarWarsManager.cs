/*
 * Renders scrolling text in perspective over a starfield. Clear puts the whole block of lines just
 * below the bottom edge, and each Timer call lifts it one pixel. Draw lays the visible lines into
 * a path, warps it into a trapezoid that narrows toward the top, and fills it. It then fades the
 * top with a gradient and draws the starfield over everything. Once the text has fully left the
 * top, Draw moves it below the bottom again, so the scroll loops.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;


namespace TelneRel.EasterEgg.StarWars
{
    class StarWarsManager
    {
        #region Private properties
        private Color swColor = Color.FromArgb(255, 75, 213, 238);
        private Starfield field = null;
        private string[] m_text = new string[] { };
        private int m_scrollingOffset = 0;
        /// <summary>
        /// Width of the trapezoid's top edge, as a percentage of the area's width.
        /// </summary>
        private int m_topPartSizePercent = 50;
        private Font m_font = new Font(FontFamily.GenericSerif, 20, FontStyle.Bold, GraphicsUnit.Pixel);
        #endregion Private properties

        #region Public properties

        public string TextToScroll
        {
            get { return String.Join("\n", m_text); }
            set { string s = value; m_text = s.Split('\n'); }
        }

        public Font TextFont
        {
            get { return m_font; }
            set { m_font = value; }
        }

        public int TopPartSizePercent
        {
            get { return m_topPartSizePercent; }
            set
            {
                // Values outside 10..100 are ignored and the previous value is kept.
                if (value >= 10 && value <= 100)
                {
                    m_topPartSizePercent = value;
                }
            }
        }
        #endregion Public properties

        #region Constructor
        public StarWarsManager()
        {
            try
            {
                // If creating the named font throws, the generic serif family is used at the same
                // size and style.
                m_font = new Font("Franklin Gothic Demi", 20, FontStyle.Bold, GraphicsUnit.Pixel);
            }
            catch
            {
                m_font = new Font(FontFamily.GenericSerif, 20, FontStyle.Bold, GraphicsUnit.Pixel);
            }
        }
        #endregion Constructor

        #region Public methods

        public void Draw(Graphics g, Size client, Rectangle area, Color back)
        {
            if (g == null) return;
            GraphicsState gs = g.Save();
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.TextRenderingHint = (System.Drawing.Text.TextRenderingHint.AntiAlias);
            g.FillRectangle(new SolidBrush(back), area);

            GraphicsPath gp = new GraphicsPath();

            int j = 0;
            for (int i = m_text.Length - 1; i >= 0; i--)
            {
                Point p = new Point((int)((client.Width - g.MeasureString(m_text[i], m_font).Width) / 2), (int)(m_scrollingOffset + client.Height - (m_text.Length - i) * m_font.Size));
                if (p.Y + m_font.Size > 0 && p.Y < area.Height)
                {
                    gp.AddString(m_text[i], m_font.FontFamily, (int)m_font.Style, m_font.Size, p, StringFormat.GenericTypographic);
                    j++;
                }
            }

            // No visible line while the offset is negative means the block has passed the top. The
            // offset is then reset to the Clear position so the scroll restarts from below.
            if (j == 0 && m_scrollingOffset < 0)
            {
                m_scrollingOffset = (int)m_font.Size * m_text.Length;
            }

            // For an area 400 wide at 50 percent, topSize is 200, so the path's top edge maps to x
            // 100..300 while its bottom spans the full width.
            int topSize = (int)(area.Width * m_topPartSizePercent / 100f);
            gp.Warp(new PointF[] {
                                     new PointF((area.Width - topSize)/2, 0),
                                     new PointF(area.Width - (area.Width - topSize)/2, 0),
                                     new PointF(0, area.Height),
                                     new PointF(area.Width, area.Height) },
                    new RectangleF(area.X, area.Y, area.Width, area.Height),
                    null,
                    WarpMode.Perspective);
            // draw scroll text
            g.FillPath(new SolidBrush(swColor), gp);
            gp.Dispose();
            gp = null;

            // Gradient from opaque background at the top to transparent at the bottom, so the text
            // fades as it recedes.
            using (Brush shadow = new LinearGradientBrush(new Point(0, 0), new Point(0, area.Height), Color.FromArgb(255, back), Color.FromArgb(0, back)))
            {
                g.FillRectangle(shadow, area);
            }

            // The starfield is drawn after the text and the gradient, so stars appear on top of
            // both.
            if (field != null) field.Draw(g);

            g.Restore(gs);
            gs = null;
        }

        /// <summary>
        /// Creates the starfield, turned 90 degrees, only if none exists yet. Clear does the same
        /// with no turn, so whichever runs first fixes both the angle and the bounds.
        /// </summary>
        public void Resize(Rectangle b, int interval)
        {
            if (field == null)
                field = new Starfield(
                    new Color[] { Color.White },
                    b, interval, 90.0f);
        }

        public void Clear(Rectangle b, int interval)
        {
            if (field == null)
                field = new Starfield(new Color[] { Color.White },
                    b, interval, 0f);
            // Font size times line count puts the first line's top exactly at the bottom edge
            // (offset + h - count * size = h).
            m_scrollingOffset = (int)m_font.Size * m_text.Length;
        }

        public void Timer()
        {
            // Moves the text one pixel up per call. The offset may go negative until Draw resets
            // it.
            m_scrollingOffset--;
        }

        public void Dispose(bool disposing)
        {
            if (m_font != null) m_font.Dispose();
            m_font = null;
        }
        #endregion Public methods
    }
}

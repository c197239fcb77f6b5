/*
 * Holds the game state and does the rendering for the Guitar Hero easter egg. A host calls Clear
 * to restart, Timer on each tick to scroll the frets, score held keys and spawn random notes, Draw
 * on each paint, and Resize when the size changes. KeyDown and KeyUp pass keys to the five fixed
 * notes. Positions are computed in a flat rectangle and then bent by a path warp into a trapezoid
 * for perspective. Calc must run after notes are added so they receive their column position and
 * the playground height.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.GuitarHero
{
    class GuitarHeroManager
    {
        #region PROPERTIES
        public int TopPartSizePercent // Real size in % of the top part of the window for the playground
        {
            get { return this.m_topPartSizePercent; }
            set
            {
                // Out-of-range values are clamped to 10–100 rather than rejected. Draw uses this
                // value as the width of the warped top edge, in percent of the area width.
                if (value < 10)
                    value = 10;
                if (value > 100)
                    value = 100;
                this.m_topPartSizePercent = value;
            }
        }
        public bool TransparentEffect { get; set; }

        public int Score { get; set; }

        public int Total { get; set; }
        #endregion PROPERTIES
       
        #region FIELDS
        /// <summary>
        /// Spacing between fret lines, equal to height / m_lines; Timer also uses it as the wrap
        /// point of the scroll offset.
        /// </summary>
        private int m_max_height = 0;
        private int m_scrollingOffset = 0;
        private int m_topPartSizePercent = 25;
        private int m_lines = 10;
        private int m_notes = 5;
        private int m_note_len = 20;// calculated on resize
        /// <summary>
        /// OLE Automation date of the last spawn, in days. It is 0 at start, so the first eligible
        /// tick spawns at once.
        /// </summary>
        private double dtNextNote = 0;
        /// <summary>
        /// Delay in seconds before the next spawn, drawn from 0–4 at each spawn.
        /// </summary>
        private int secNextNote = 0;
        /// <summary>
        /// Number of notes spawned since Reset; spawning stops once it reaches Total.
        /// </summary>
        private int counter = 0;
        private Random rand;
        private StaticNote[] fixedNotes;
        private List<DynamicNote> notes;
        #endregion FIELDS

        #region CONSTRUCTORS

        public GuitarHeroManager()
        {
            Total = 100;
            notes = new List<DynamicNote>();
            // Each array position equals the column index passed in, which CheckScore relies on
            // when it matches DynamicNote.Column against i.
            fixedNotes = new StaticNote[]{
                                            new StaticNote(Color.Lime, 0),
                                            new StaticNote(Color.Red, 1),
                                            new StaticNote(Color.Yellow, 2),
                                            new StaticNote(Color.Blue, 3),
                                            new StaticNote(Color.Orange, 4),
                                        };

        }

        #endregion CONSTRUCTORS

        #region METHODS
        public void KeyDown(Keys e)
        {
            if (fixedNotes == null)
                return;
            foreach (StaticNote n in fixedNotes)
            {
                if (n == null)
                    continue;
                n.KeyDown(e);
            }
        }

        public void KeyUp(Keys e)
        {
            if (fixedNotes == null)
                return;
            foreach (StaticNote n in fixedNotes)
            {
                if (n == null)
                    continue;
                n.KeyUp(e);
            }
        }

        public void Draw(System.Drawing.Graphics g, System.Drawing.Rectangle area, System.Drawing.Font f, System.Drawing.Color back)
        {
            if (g == null)
                return;
            if (f == null)
                return;
            // The state is saved so that the smoothing and text settings changed here are undone
            // by Restore at the end.
            var state = g.Save();
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            // draw score
            using (StringFormat sf = new StringFormat())
            {
                sf.Alignment = StringAlignment.Far;
                sf.LineAlignment = StringAlignment.Near;
                using (SolidBrush b = new SolidBrush(Color.Black))
                {
                    g.DrawString(String.Format("SCORE: {0}", Score), f, b, area, sf);
                }
            }
            // draw playground
            int topWidth = (int)((area.Size.Width * m_topPartSizePercent / 100f));
            using (GraphicsPath path = new GraphicsPath())
            {
                for (int i = 0; i < m_lines; i++)
                {
                    // Each fret is a 2-pixel-high bar between the rails, shifted down by the
                    // scroll offset. For example, height 400 gives spacing 40, so the bars sit at
                    // 0, 40, 80 and so on, plus the offset.
                    int y = m_max_height * i + m_scrollingOffset;
                    path.AddLine(new Point(area.Size.Width * 5 / 6 - 2, y), new Point(area.Size.Width / 6 + 2, y));
                    path.AddLine(new Point(area.Size.Width * 5 / 6 - 2, y), new Point(area.Size.Width * 5 / 6 - 2, y + 2));
                    path.AddLine(new Point(area.Size.Width * 5 / 6 - 2, y + 2), new Point(area.Size.Width / 6 + 2, y + 2));
                    path.AddLine(new Point(area.Size.Width / 6 + 2, y + 2), new Point(area.Size.Width / 6 + 2, y));
                    path.CloseFigure();
                }
                // With no CloseFigure between them, these four lines join into one figure that
                // outlines the two 4-pixel side rails at W/6 and 5W/6.
                path.AddLine(new Point(area.Size.Width / 6, 0), new Point(area.Size.Width / 6, area.Size.Height));
                path.AddLine(new Point(area.Size.Width / 6 + 4, area.Size.Height), new Point(area.Size.Width / 6 + 4, 0));
                path.AddLine(new Point(area.Size.Width * 5 / 6 - 4, 0), new Point(area.Size.Width * 5 / 6 - 4, area.Size.Height));
                path.AddLine(new Point(area.Size.Width * 5 / 6, area.Size.Height), new Point(area.Size.Width * 5 / 6, 0));
                path.CloseFigure();
                // Bends the flat path into perspective. For example, width 600 at 25% gives
                // topWidth 150, so the top edge spans x 225 to 375 while the bottom stays at 0 to
                // 600.
                ApplyWarp(path, area, topWidth);
                using (SolidBrush b = new SolidBrush(Color.Black))
                {
                    g.FillPath(b, path);
                }
            }
            foreach (DynamicNote n in notes)
            {
                if (n == null)
                    continue;
                // Notes advance inside Draw, so they fall one pixel per paint rather than one per
                // timer tick.
                n.Update();
                if (n.IsOver)
                    continue;
                using (GraphicsPath gp = new GraphicsPath())
                {
                    // Draw duration LINE
                    if (n.Duration > 0)
                    {
                        // The duration tail is an 8-pixel-wide bar centred on the note, rising
                        // Duration pixels above the note's top.
                        gp.AddLine(new Point(n.Bounds.X + n.Bounds.Width / 2 - 4, n.Bounds.Y), new Point(n.Bounds.X + n.Bounds.Width / 2 - 4, n.Bounds.Y - n.Duration));
                        gp.AddLine(new Point(n.Bounds.X + n.Bounds.Width / 2 - 4, n.Bounds.Y - n.Duration), new Point(n.Bounds.X + n.Bounds.Width / 2 + 4, n.Bounds.Y - n.Duration));
                        gp.AddLine(new Point(n.Bounds.X + n.Bounds.Width / 2 + 4, n.Bounds.Y - n.Duration), new Point(n.Bounds.X + n.Bounds.Width / 2 + 4, n.Bounds.Y));
                        gp.CloseFigure();
                    }
                    // Draw NOTE
                    if (n.Bounds.Y + n.Bounds.Height <= area.Size.Height)
                        gp.AddEllipse(n.Bounds);
                    // The head ellipse is added only while its bottom lies inside the area, but
                    // the tail can still show above it. When neither the tail nor the head was
                    // added, the warp and fill are skipped.
                    if (gp.PointCount > 0)
                    {
                        ApplyWarp(gp, area, topWidth);
                        try
                        {
                            using (SolidBrush b = new SolidBrush(n.Color))
                            {
                                g.FillPath(b, gp);
                            }
                        }
                        catch { }
                    }
                }
            }
            // Fixed notes are drawn in their flat bounds without the warp. The warp leaves the
            // bottom edge of the area where it is, and that is where these notes sit.
            for (int i = 0; i < fixedNotes.Length; i++)
            {
                using (SolidBrush b = new SolidBrush(fixedNotes[i].Color))
                {
                    g.FillEllipse(b, fixedNotes[i].Bounds);
                }
                using (SolidBrush b = new SolidBrush(Color.Black))
                {
                    using (StringFormat sf = new StringFormat())
                    {
                        sf.LineAlignment = StringAlignment.Center;
                        sf.Alignment = StringAlignment.Center;
                        g.DrawString(fixedNotes[i].Label, f, b, fixedNotes[i].Bounds, sf);
                    }

                }
            }
            if (TransparentEffect)
            {
                // Vertical fade from the opaque back colour at the top to fully transparent at the
                // bottom, drawn over everything else so the far end of the track fades out.
                using (System.Drawing.Brush b1 = new LinearGradientBrush(new Point(0, 0), new Point(0, area.Size.Height), Color.FromArgb(255, back), Color.FromArgb(0, back)))
                {
                    g.FillRectangle(b1, area);
                }
            }
            g.Restore(state);
            state = null;
        }

        public void Resize(Size sz)
        {
            Calc(sz);
        }

        public void Clear(Size sz)
        {
            Reset();
            Calc(sz);
        }

        public void Timer(Size sz)
        {
            // Advances the scroll by one pixel per tick and wraps after one fret spacing, so the
            // bars seem to move without end.
            m_scrollingOffset++;
            if (m_scrollingOffset > m_max_height)
                m_scrollingOffset = 0;
            // Scoring runs before spawning, so notes added in this tick are not checked until the
            // next one.
            CheckScore();
            if (IsToAdd())
            {
                DateTime dt = DateTime.UtcNow;
                // OA dates are in days, so dividing by 86400 turns the delay in seconds into days.
                // For example, secNextNote 3 requires about 0.0000347 days to pass.
                if (dt.ToOADate() - dtNextNote > ((double)secNextNote) / 86400)
                {
                    dtNextNote = dt.ToOADate();
                    // A new Random, seeded with the current millisecond, is built for each spawn.
                    rand = new Random(dt.Millisecond);
                    secNextNote = rand.Next(0, 5);
                    // Each spawn adds one or two notes, all with the same duration. Their columns
                    // are drawn independently, so two notes can land in the same column.
                    int nCount = rand.Next(1, 3);
                    int duration = rand.Next(0, 100);// 0=NOTE , > 0 = DURATION
                    // A spawn that begins with an even count of notes so far gets only plain notes
                    // with no tail; for example, the first spawn, at counter 0, always does.
                    if (counter % 2 == 0)
                        duration = 0;// First of all, only perpendicular notes

                    for (int i = 0; i < nCount; i++)
                    {
                        int idx = rand.Next(0, 5);
                        notes.Add(new DynamicNote(fixedNotes[idx].NormalColor, duration, idx));
                        counter++;

                    }
                    // New notes have X and Y of 0 until Calc places them in their column and gives
                    // them the playground height. Their Y stays 0, so they start at the top.
                    Calc(sz);
                }
            }
        }

        public void Dispose(bool disposing)
        {
            rand = null;
        }
        #endregion METHODS

        #region PRIVATE METHODS
        private void CheckScore()
        {
            if (notes == null)
                return;
            if (fixedNotes == null)
                return;
            // Only columns whose key is held are checked; notes in other columns are left
            // untouched in this tick.
            for (int i = 0; i < fixedNotes.Length; i++)
            {
                StaticNote fn = fixedNotes[i];
                if (fn == null)
                    continue;
                if (!fn.IsPressed)
                    continue;
                foreach (DynamicNote n in notes)
                {
                    DynamicNote dn = n as DynamicNote;
                    if (dn == null || dn.Column != i)
                        continue;
                    // Compares the flat, unwarped bounds of both notes, which share the same
                    // unwarped layout.
                    dn.Check(fn.Bounds);
                }
            }
            // The score is rebuilt from every note on each tick: falling notes add 0, and finished
            // notes add 2, 1 or −1.
            int s = 0;
            foreach (DynamicNote n in notes)
            {
                DynamicNote dn = n as DynamicNote;
                if (dn == null)
                    continue;
                s += dn.Score;
            }
            Score = s;
        }

        private void ApplyWarp(GraphicsPath path, Rectangle area, int w)
        {
            if (path == null)
                return;
            // Maps the corners of the area to a trapezoid whose top edge is w wide and centred and
            // whose bottom edge is the full width.
            path.Warp(new[] { 
                    new PointF((area.Width - w) / 2,0), 
                    new PointF(area.Width-(area.Width-w)/2 , 0), 
                    new PointF(0 , area.Height), 
                    new PointF(area.Width, area.Height) 
                }, new RectangleF(area.X, area.Y, area.Width, area.Height));
        }

        private bool IsToAdd()
        {
            // counter rises per note, not per spawn, so a spawn of two notes at counter 99 leaves
            // it at 101.
            return (counter < Total);
        }

        private void Reset()
        {
            counter = 0;
            Score = 0;
            if (notes == null)
                return;
            notes.Clear();
        }

        private void Calc(Size sz)
        {
            if (notes == null)
                return;
            if (fixedNotes == null)
                return;
            // For example, a size of 600×400 gives a fret spacing of 40 and a note length of 400 /
            // 5 = 80, so the five columns fill the middle two thirds of the width.
            m_max_height = sz.Height / m_lines;
            m_note_len = (sz.Width * 2 / 3) / m_notes;
            for (int i = 0; i < fixedNotes.Length; i++)
            {
                StaticNote n = fixedNotes[i];
                if (n == null)
                    continue;
                n.Resize(sz, m_note_len);
                n = null;
            }
            for (int i = 0; i < notes.Count; i++)
            {
                DynamicNote n = notes[i];
                if (n == null)
                    continue;
                n.Resize(sz, m_note_len);
                n = null;
            }
        }

        #endregion PRIVATE METHODS

    }
}

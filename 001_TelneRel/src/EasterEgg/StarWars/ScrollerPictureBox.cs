/*
 * Picture box that hosts the scrolling-text animation of StarWarsManager. On each tick the timer
 * calls manager.Timer, which lifts the text one pixel, and then invalidates so OnPaint can have
 * the manager draw everything. Start sets the text and resets the scroll before starting the
 * timer. Mouse clicks change the timer interval.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace TelneRel.EasterEgg.StarWars
{
    class ScrollerPictureBox : PictureBox
    {
        private Timer m_timer;
        private StarWarsManager manager;

        public int Interval
        {
            get { return m_timer.Interval; }
            set { m_timer.Interval = value; }
        }
        /// <summary>
        /// At the 50 ms default the text moves 1 pixel per tick, about 20 pixels a second.
        /// </summary>
        public ScrollerPictureBox()
        {
            manager = new StarWarsManager();
            m_timer = new Timer();
            m_timer.Interval = 50;
            m_timer.Tick += new EventHandler(OnTimerTick);

            // With UserPaint, AllPaintingInWmPaint and OptimizedDoubleBuffer, all painting goes
            // through OnPaint into a back buffer with no separate background erase.
            SetStyle(ControlStyles.UserPaint |
                                ControlStyles.AllPaintingInWmPaint |
                                ControlStyles.OptimizedDoubleBuffer, true);
            UpdateStyles();
            BackColor = Color.Black;
        }

        public void Start(string sText)
        {
            if (manager == null) return;
            manager.TextToScroll = sText;
            manager.Clear(this.Bounds, Interval);
            if (m_timer != null) m_timer.Start();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            if (manager == null) return;
            manager.Draw(pe.Graphics, this.ClientSize, this.Bounds,
                this.BackColor);
        }

        /// <summary>
        /// The manager builds its starfield only on the first Resize or Clear, so later resizes
        /// keep the first bounds.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (manager != null)
                manager.Resize(this.Bounds, Interval);
            Invalidate();
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            // A left click shortens the interval by 5 ms, which speeds up the scroll, down to 15
            // ms. A right click lengthens it by 5 ms, up to 1000 ms. From 50 ms, seven left clicks
            // reach 15.
            if (e.Button == MouseButtons.Left)
            {
                m_timer.Interval -= 5;
                if (m_timer.Interval < 15)
                {
                    m_timer.Interval = 15;
                }
            }
            else if (e.Button == MouseButtons.Right)
            {
                m_timer.Interval += 5;
                if (m_timer.Interval > 1000)
                {
                    m_timer.Interval = 1000;
                }
            }
            base.OnMouseClick(e);
        }

        protected override void Dispose(bool disposing)
        {
            if (m_timer != null)
            {
                m_timer.Enabled = false;
                m_timer.Tick -= new EventHandler(OnTimerTick);
                m_timer.Dispose();
                m_timer = null;
            }

            if (manager != null) manager.Dispose(disposing);
            manager = null;

            base.Dispose(disposing);
        }

        private void OnTimerTick(Object sender, EventArgs e)
        {
            if (manager == null) return;
            manager.Timer();
            Invalidate();
        }
    }
}

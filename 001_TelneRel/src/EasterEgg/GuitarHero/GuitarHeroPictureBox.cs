/*
 * A PictureBox that hosts the Guitar Hero game. It owns a GuitarHeroManager and a WinForms timer,
 * forwards key presses, size changes and paints to the manager, and repaints on every tick. A
 * click starts or restarts the game by clearing the manager and starting the timer. Until then,
 * only resizes, keys and paints reach the manager.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Threading;

namespace TelneRel.EasterEgg.GuitarHero
{
    class GuitarHeroPictureBox : PictureBox
    {
        #region PROPERTIES
        public int Interval
        {
            // Both accessors ignore the call once Dispose has set the timer to null.
            get { if (this.m_timer == null) return 0; return this.m_timer.Interval; }
            set
            {
                if (this.m_timer == null)
                    return;
                this.m_timer.Interval = value;
            }
        }

        public int TopPartSizePercent // Real size in % of the top part of the window for the playground
        {
            get
            {
                if (this.manager == null)
                    return 0;
                return this.manager.TopPartSizePercent;

            }
            set
            {
                if (this.manager == null)
                    return;
                // Unlike the manager's setter, which clamps, this setter throws for values outside
                // 10–100 and repaints when the value is accepted.
                if (value >= 10 && value <= 100)
                {
                    this.manager.TopPartSizePercent = value;
                    this.Invalidate();
                }
                else throw new System.ComponentModel.InvalidEnumArgumentException("The value must be more than zero. and less than 100.");
            }
        }

        public bool TransparentEffect
        {
            get { if (this.manager == null) return false; return this.manager.TransparentEffect; }
            set
            {
                if (this.manager == null)
                    return;
                this.manager.TransparentEffect = value;
            }
        }
        #endregion PROPERTIES

        #region FIELDS
        private System.Windows.Forms.Timer m_timer = null;
        private GuitarHeroManager manager = null;
        #endregion FIELDS
        #region CONSTRUCTORS
        public GuitarHeroPictureBox()
        {
            manager = new GuitarHeroManager();
            m_timer = new System.Windows.Forms.Timer();
            // Ticks every 25 ms. The WinForms timer raises Tick on the UI thread, the same thread
            // as paints and key events.
            m_timer.Interval = 25;
            m_timer.Tick += new EventHandler(this.OnTimerTick);
            // Double buffering, with all painting done in WM_PAINT, avoids flicker from the
            // frequent full redraws.
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            this.UpdateStyles();
            // Used for both the score text and the key labels.
            this.Font = new System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 16.0F);
        }

        #endregion CONSTRUCTORS

        #region METHODS
        public void KeyPressedDown(Keys e)
        {
            if (manager == null)
                return;
            manager.KeyDown(e);
        }

        public void KeyPressedUp(Keys e)
        {
            if (manager == null)
                return;
            manager.KeyUp(e);
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
            if (manager == null)
                return;
            // Each paint also moves the notes one pixel, because Draw calls Update on them.
            manager.Draw(pe.Graphics, this.Bounds, this.Font, this.BackColor);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (manager != null)
                manager.Resize(this.Size);
            // Repaints after a resize so the layout recomputed by the manager is shown.
            this.Invalidate();
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            // A click resets the counter and the score and recomputes positions. Start has no
            // effect if the timer is already running.
            if (manager != null)
                manager.Clear(this.Size);
            m_timer.Start();
        }

        protected override void Dispose(bool disposing)
        {
            // The timer is stopped and unhooked before it is disposed, so no tick runs during
            // teardown. The null fields make repeated calls harmless.
            if (this.m_timer != null)
            {
                this.m_timer.Enabled = false;
                this.m_timer.Tick -= new EventHandler(this.OnTimerTick); this.m_timer.Dispose();
                this.m_timer = null;
            }
            if (manager != null)
                manager.Dispose(disposing);
            manager = null;
            base.Dispose(disposing);
        }

        private void OnTimerTick(object sender, EventArgs e)
        {
            if (this.manager == null)
                return;
            // Scores and spawns notes, then invalidates so that Draw runs and moves the notes.
            this.manager.Timer(this.Size);
            this.Invalidate();
        }

        #endregion METHODS
    }
}

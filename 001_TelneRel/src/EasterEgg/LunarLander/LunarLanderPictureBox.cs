/*
 * Hosts a Game inside a double-buffered PictureBox and drives it with a 50 ms System.Timers.Timer
 * that starts on the first click. Each tick moves onto the UI thread, advances the game by one
 * interval, and invalidates the control. OnPaint then replaces Image with the game's latest
 * drawing. Key events forwarded from the owning form go to the game, and Escape swaps in a fresh
 * Game.
 */
using System;
using System.Drawing;
using System.Timers;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.LunarLander
{
    internal class LunarLanderPictureBox : PictureBox
    {
        #region Variables

        private System.Timers.Timer m_timer;
        private Game lunarGame;

        #endregion
        #region Delegates

        private delegate void TimerElapsedCallback(object source, ElapsedEventArgs e);

        #endregion
        #region Constructor

        public LunarLanderPictureBox()
		{
            this.lunarGame = new Game();

			this.m_timer = new System.Timers.Timer();
			// Also sets the step size: each tick advances the game by this many milliseconds.
			this.m_timer.Interval = 50;
			this.m_timer.Elapsed += new ElapsedEventHandler(this.TimerElapsed);

            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            this.UpdateStyles();
		}

        #endregion
        #region Events

        public void KeyPressedDown(Keys e)
        {
            // Escape starts a new Game before the key is forwarded, so the new game also receives
            // the Escape press.
            if (e == Keys.Escape)
                this.lunarGame = new Game();

            if (this.lunarGame == null)
                return;

            this.lunarGame.KeyDown(e);
        }

        public void KeyPressedUp(Keys e)
        {
            if (this.lunarGame == null)
                return;

            this.lunarGame.KeyUp(e);
        }

        #endregion
        #region Overrides

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

            if (this.lunarGame == null)
                return;

            // The frame is pulled here rather than in the timer, so the game is drawn only when
            // the control repaints.
            this.Image = (Image)this.lunarGame.Draw();
        }

		protected override void OnClick(EventArgs e)
		{
			base.OnClick(e);
			
			// Only a click starts the game loop; before that, the control shows whatever image it
			// already has.
			this.m_timer.Start();
		}

        protected override void Dispose(bool disposing)
        {
            if (m_timer != null)
            {
                m_timer.Enabled = false;
                m_timer.Elapsed -= new ElapsedEventHandler(this.TimerElapsed);
                m_timer.Dispose();
                m_timer = null;
            }

            if(this.lunarGame != null)
                this.lunarGame.Dispose();

            this.lunarGame = null;

            base.Dispose(disposing);
        }

        #endregion
        #region Functions

        /// <summary>
        /// System.Timers.Timer raises Elapsed on a thread-pool thread, so the first call re-invokes
        /// itself on the UI thread, and only that second pass touches the game and the control.
        /// </summary>
        private void TimerElapsed(object sender, ElapsedEventArgs e)
        {
            try
            {
                if (this.InvokeRequired)
                {
                    this.Invoke(new TimerElapsedCallback(this.TimerElapsed), new Object[] { sender, e });
                }
                else
                {
                    if (this.lunarGame == null)
                        return;

                    // A 50 ms interval gives 50 × 10,000 = 500,000 ticks, a fixed step that does
                    // not depend on how late the timer fired.
                    this.lunarGame.Update(new TimeSpan((long)((int)m_timer.Interval * TimeSpan.TicksPerMillisecond)));

                    this.Invalidate();
                }
            }
            catch
            {
            }
        }

        #endregion
    }
}

/*
 * Base for small popup forms that close themselves: after Load a System.Timers.Timer polls and
 * closes the form once TimerElapsed seconds have passed since dtTimer, and any key press closes it
 * at once. Both paths meet in FormOnClose, which raises OnDisposing, sets DialogResult to OK and
 * closes on the UI thread. Subclasses restart the countdown by writing the current time into
 * dtTimer. FormPropertySingleton holds one form at a time and replaces it on each Create.
 */
using System;
using System.Windows.Forms;
using System.Timers;

namespace TelneRel.Forms
{
    public class FormProperty : Form, IFormProperty
    {
        public event EventHandler OnDisposing;

        private System.Timers.Timer tmr;

        /// <summary>
        /// Idle time in seconds before the form closes; it is only read in Timer, so a change takes
        /// effect on the next tick.
        /// </summary>
        public int TimerElapsed { get { return _timerElapsed; } set { _timerElapsed = value; } }

        private delegate void FormOnCloseCallback();
        private delegate void TimerCallback();

        /// <summary>
        /// Time of last activity as an OLE Automation date, in days; set on Load and reset by
        /// subclasses to postpone closing.
        /// </summary>
        protected double dtTimer = 0;
        private int _timerElapsed = 5;

        public FormProperty()
        {
            InitializeLanguage();

            Load += Form_Load;
            FormClosed += Form_FormClosed;

            KeyPress += Form_KeyPress;

            tmr = new System.Timers.Timer();
            tmr.Elapsed += new ElapsedEventHandler(Timer_Elapsed);
        }

        void InitializeLanguage()
        {
            
        }

        private void Timer()
        {
            // Converts seconds to days to match the OA date: the default 5 gives 5/86400 ≈
            // 0.0000579 days, so the form closes on the first tick at least five seconds after
            // dtTimer.
            if(DateTime.UtcNow.ToOADate() - dtTimer < _timerElapsed / 86400d) return;
            tmr.Enabled = false;
            FormOnClose();
        }

        private void Timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            try
            {
                // Elapsed runs on a thread-pool thread, so the check is posted to the UI thread;
                // any exception here is discarded.
                if(this.InvokeRequired)
                {
                    this.BeginInvoke(new TimerCallback(Timer));
                }
                else
                {
                    Timer();
                }
            }
            catch
            {
                
            }
        }

        private void Form_Load(object sender, EventArgs e)
        {
            dtTimer = DateTime.UtcNow.ToOADate();
            tmr.Enabled = true;
        }

        private void Form_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Releases the timer once; the null check makes a second close event a no-op.
            if(tmr == null) return;

            tmr.Enabled = false;
            tmr.Elapsed -= new ElapsedEventHandler(Timer_Elapsed);
            tmr.Dispose();
            tmr = null;
        }

        private void Form_KeyPress(object sender, KeyPressEventArgs e)
        {
            FormOnClose();
        }

        protected void FormOnClose()
        {
            if (this.IsDisposed) return;

            try
            {
                if (this.InvokeRequired)
                {
                    if (this.IsDisposed) return;

                    this.BeginInvoke(new FormOnCloseCallback(FormOnClose));
                }
                else
                {
                    if (this.IsDisposed) return;

                    if (OnDisposing != null) OnDisposing(this, new EventArgs());
                    this.DialogResult = DialogResult.OK;
                    Close();
                }
            }
            catch
            {
                
            }
        }

        Control IFormProperty.Parent
        {
            get => Parent;
            set => Parent = value;
        }
    }


    public static class FormPropertySingleton
    {
        private static FormProperty _Instance;
        public static FormProperty Instance
        {
            get
            {
                if (_Instance == null)
                    _Instance = new FormProperty();
                return _Instance;
            }
        }

        public static bool IsInitialized { get { return _Instance != null; } }

        /// <summary>
        /// Closes and disposes the previous form first; if t cannot be built or is not a
        /// FormProperty, both the result and Instance are null.
        /// </summary>
        public static FormProperty Create(Type t)
        {
            if (IsInitialized) Dispose();

            try
            {
                _Instance = Activator.CreateInstance(t) as FormProperty;
            }
            catch
            {
                _Instance = null;
            }
            return _Instance;
        }

        public static void Dispose()
        {
            if (IsInitialized) _Instance.Close();
            if (IsInitialized) _Instance.Dispose();

            _Instance = null;
        }

    }
}

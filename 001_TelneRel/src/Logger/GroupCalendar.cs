/*
 * Wraps a month calendar in a Krypton header group and bolds the days for which an AbstractLogger
 * reports logs. Callers hand over a logger through Initialize, then call LoggedDays with a date
 * range. GetDaysInRange expands that range into one DateTime per day, running on the UI thread and
 * reporting progress through CalendarFindingDateProgress. LoadLoggedDays then asks the logger
 * which of those days have logs and bolds them. When the user picks a new date,
 * calendarLog_DateChanged re-bolds that date's month, raises CalendarDateChanged and shows the
 * date in the header description.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Threading;

namespace TelneRel.Logger
{
    public class GroupCalendar : ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
    {
        #region EVENTS
        public event CalendarDateChangedHandler CalendarDateChanged;
        public event CalendarFindingDateProgressHandler CalendarFindingDateProgress;
        #endregion // EVENTS


        #region DELEGATES
        public delegate void CalendarDateChangedHandler(DateRangeEventArgs e);
        public delegate void CalendarFindingDateProgressHandler(string sMessage);
        /// <summary>
        /// Matches GetDaysInRange so that Invoke can re-enter it on the UI thread with the same
        /// three arguments.
        /// </summary>
        private delegate List<DateTime> GetDaysInRangeCallback(DateTime st, DateTime et, bool progress);
        #endregion // DELEGATES


        #region PROPERTIES
        /*
         * Minimum date allowed to set
         */
        public DateTime MinDate
        { get { return (calendarLog == null) ? DateTime.MinValue : calendarLog.MinDate; } }

        /*
         * Day selected
         */
        public DateTime SelectionStart
        {
            // Falls back to today while the calendar control does not exist.
            get { return (calendarLog == null) ? DateTime.Today : calendarLog.SelectionStart; }
            set
            {
                if (calendarLog == null) return;
                calendarLog.SelectionStart = value;
            }
        }
        #endregion // PROPERTIES


        #region ATTRIBUTES
        /// <summary>
        /// Date last handled by calendarLog_DateChanged, so that repeated events for the same date
        /// are ignored.
        /// </summary>
        private DateTime lastDtSelected;                                            // Keep for comparison

        private AbstractLogger _Logger;                                             // Logger used to query calendar
        private ComponentFactory.Krypton.Toolkit.KryptonMonthCalendar calendarLog;   // Calendar control
        #endregion // ATTRIBUTES


        #region CONSTRUCTORS
        /// <summary>
        /// Calendar component
        /// </summary>
        public GroupCalendar()
        {
            // Visual components
            InitializeComponent();

            // Initialize language
            InitializeLanguage();
        }

        private void InitializeLanguage()
        {
            // The key "Calendar" is pushed with a setter, and the setter writes the translation of
            // the key it receives into the primary heading.
            Translator.Instance.Push<string>(x => { ValuesPrimary.Heading = Translator.Instance.T(x); }, "Calendar");
        }
        #endregion // CONSTRUCTORS


        #region PUBLIC_METHODS
        /// <summary>
        /// True only while Initialize runs; while it is set, date-change handling and month
        /// repainting return early.
        /// </summary>
        private bool bInitialize = false;
        /*
         * Initialization of calendar log
         */
        public void Initialize(AbstractLogger log)
        {
            bInitialize = true;
            _Logger = log;          // Set logger to use
            bInitialize = false;
        }

        /*
         * Set current date
         */
        public void SetToday( DateTime today )
        {
            if (calendarLog == null) return;
            calendarLog.TodayDate = today;
        }

        /*
         * Paint the days that have logs
         */
        public void LoggedDays(DateTime st, DateTime et)
        {
            // DateTime.MinValue means no specific day is requested, so paintLoggedDays selects the
            // first logged day the logger returns.
            LoggedDays(st, et, DateTime.MinValue);
        }
        public void LoggedDays(DateTime st, DateTime et, DateTime dtSelect)
        {
            // With progress on, each day sleeps 1 ms and raises a progress message, so a 31-day
            // range takes at least 31 ms plus the handlers' time.
            List<DateTime> ldDt = GetDaysInRange(st, et, true);
            if (ldDt == null) return;

            // Paint the days
            paintLoggedDays(ldDt, dtSelect);
            ldDt = null;
        }

        /*
         * Launch progress into a label
         */
        private void LaunchProgress(string sMessage)
        {
            if( CalendarFindingDateProgress == null ) return;
            CalendarFindingDateProgress(sMessage);
        }

        /*
         * Retrieve days between start and end time
         * @return List<DateTime> of days
         */
        private List<DateTime> GetDaysInRange(DateTime st, DateTime et, bool progress)
        {
            // Called off the UI thread, it re-runs itself through a blocking Invoke and returns
            // the list produced there.
            if (this.InvokeRequired)
            {
                GetDaysInRangeCallback d = new GetDaysInRangeCallback(GetDaysInRange);
                return this.Invoke(d, new object[] { st, et, progress }) as List<DateTime>;
            }
            else
            {
                List<DateTime> ldDays = new List<DateTime>();
                // The time of day of st is kept and compared with et, so st 10:00 on the 30th and
                // et 00:00 on the 1st give only the 30th and the 31st, while both at midnight give
                // three days.
                DateTime dtCurrent = st;

                // Loop between days
                while (dtCurrent <= et)
                {
                    ldDays.Add(dtCurrent);
                    dtCurrent = dtCurrent.AddDays(1);

                    // Some progress
                    if (progress) Thread.Sleep(1);
                    // dtCurrent has already advanced, so the message names the day after the one
                    // just added.
                    if (progress) LaunchProgress(string.Format(Translator.Instance.T("Checking {0}"), dtCurrent.Date.ToShortDateString() ));
                }
                if (progress) Thread.Sleep(1);
                if (progress) LaunchProgress(Translator.Instance.T("Searching logged days..."));
                return ldDays;
            }
        }
        
        /*
         * Paint logged days of the given list
         */
        private void paintLoggedDays(List<DateTime> ldDt, DateTime dtToSelect)
        {
            // A requested day is first looked up on its own with selection on, so it becomes the
            // selection only if it has logs. The full list is then bolded without selecting. With
            // no requested day, the full list's first logged day is selected.
            if (calendarLog == null) return;
            if (_Logger == null) return;

            // Select a specific day
            bool bSelect = dtToSelect != DateTime.MinValue;
        
            // Load days to select first
            if( bSelect ) LoadLoggedDays(new List<DateTime>() { dtToSelect }, bSelect );

            // Load all days
            LoadLoggedDays( ldDt, !bSelect );
        }
        /*
         * Bold the days of the given list that have logs
         */
        private void LoadLoggedDays(List<DateTime> ldDt, bool bSelect)
        {
            if (calendarLog == null) return;
            if (_Logger == null) return;

            // Get logged days
            List<DateTime> ldLog = _Logger.getLoggedDays(ldDt);
            // A null answer from the logger ends the call before any selection, bolding or
            // refresh.
            if (ldLog == null) return;

            // Select first day
            if (bSelect && ldLog != null && ldLog.Count > 0) calendarLog.SelectionStart = ldLog[0];
            if (bSelect) LaunchProgress(string.Format(Translator.Instance.T("Found {0} logged dates"), ldLog.Count));
        
            // Sort ldLog
            if (ldLog.Count > 1) ldLog.Sort((x, y) => y.Date.CompareTo(x.Date));

            // Bold days returned
            foreach (DateTime dt in ldLog)
            {
                // Bolded dates accumulate across calls; nothing here clears earlier ones.
                calendarLog.AddBoldedDate(dt);
                if (bSelect) LaunchProgress(string.Format(Translator.Instance.T("Found log on {0}"), dt.Date.ToShortDateString()));
            }

            // Force to refresh
            calendarLog.Refresh();
            
            // Clean up
            ldLog = null;
        }
        #endregion // PUBLIC_METHODS


        #region PRIVATE_METHODS
        /*
         * DEVICES LOG - CALENDAR: DATE CHANGED
         */
        private void calendarLog_DateChanged(object sender, DateRangeEventArgs e)
        {
            // With no subscriber, the month is not repainted and the description is not updated
            // either.
            if (CalendarDateChanged == null) return;
            if (bInitialize) return;
            if (e.Start == lastDtSelected) return;

            // Paint days
            refreshPaintLoggedDays(e.Start);

            // Fire custom event
            CalendarDateChanged(e);

            // Update info
            this.ValuesPrimary.Description = e.Start.ToShortDateString();
            lastDtSelected = e.Start;
            // lastDtSelected is stored before this write, so any DateChanged it raises stops at
            // the equality check above.
            SelectionStart = lastDtSelected;
        }

        /*
         * Refresh local calendar highlights
         */
        private void refreshPaintLoggedDays(DateTime dt)
        {
            if (CalendarDateChanged == null) return;
            if (bInitialize) return;

            // Covers the whole month of dt, without progress: for 15 Feb 2024 the range is 1 to 29
            // Feb, 29 days.
            List<DateTime> ldDt = GetDaysInRange(new DateTime(dt.Year, dt.Month, 1),             
                                                 new DateTime(dt.Year, dt.Month, 
                                                    DateTime.DaysInMonth(dt.Year, dt.Month)),
                                                 false);
            if (ldDt == null || !( ldDt.Count > 0 )) return;

            // Paint the days
            LoadLoggedDays(ldDt, false);
            ldDt = null;
        }
        #endregion // PRIVATE_METHODS


        #region DWING_EMULATORS
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// Disposes the designer container only on an explicit dispose, then lets the base group
        /// release the rest.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.calendarLog = new ComponentFactory.Krypton.Toolkit.KryptonMonthCalendar();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.Panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // headCalendar
            // 
            this.AllowButtonSpecToolTips = true;
            this.AutoCollapseArrow = false;
            this.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Primary;
            this.HeaderVisibleSecondary = false;
            this.Location = new System.Drawing.Point(0, 0);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "headCalendar";
            // 
            // headCalendar.Panel
            // 
            this.Panel.Controls.Add(this.calendarLog);
            this.Size = new System.Drawing.Size(238, 213);
            this.TabIndex = 50;
            this.ValuesPrimary.Heading = "Calendar";
            this.ValuesPrimary.Image = null;
            // 
            // calendarLog
            // 
            this.calendarLog.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.calendarLog.Location = new System.Drawing.Point(3, 3);
            this.calendarLog.MaxSelectionCount = 1;
            this.calendarLog.MinDate = new System.DateTime(2008, 1, 1, 0, 0, 0, 0);
            this.calendarLog.Name = "calendarLog";
            this.calendarLog.OverrideBolded.Day.Back.Color1 = System.Drawing.Color.Red;
            this.calendarLog.OverrideBolded.Day.Back.Color2 = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(128)))), ((int)(((byte)(128)))));
            this.calendarLog.OverrideBolded.Day.Back.ColorStyle = ComponentFactory.Krypton.Toolkit.PaletteColorStyle.HighlightForm;
            this.calendarLog.OverrideBolded.Day.Back.Draw = ComponentFactory.Krypton.Toolkit.InheritBool.True;
            this.calendarLog.ShowTodayCircle = false;
            this.calendarLog.Size = new System.Drawing.Size(230, 184);
            this.calendarLog.TabIndex = 44;
            this.calendarLog.DateChanged += new System.Windows.Forms.DateRangeEventHandler(this.calendarLog_DateChanged);
            // 
            // GroupCalendar
            // 
            this.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        #endregion DWING_EMULATORS
    }
}

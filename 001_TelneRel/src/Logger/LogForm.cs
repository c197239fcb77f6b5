/*
 * A window that shows one logger's entries for a chosen day, built from a calendar, a filter
 * panel, a grid and a preview pane that the designer wires to the handlers below. The constructor
 * gives the logger to the preview, calendar and grid and works out a date window around the
 * starting date. Load subscribes to two logger events and asks the calendar to find logged days in
 * that window. Picking a date reads entries through createStructs, and FillLogs pushes them into
 * the grid and the filters. Filter clicks refill the grid through ApplyFilters, and progress text
 * leaves through OnMessageLoading.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections.Generic;

using ComponentFactory.Krypton.Toolkit;

using TelneRel.Forms;

namespace TelneRel.Logger
{
    public partial class LogForm : KryptonForm
    {
        public event OnMessageErrorHandler OnMessageError;
        public event OnMessageLoadingHandler OnMessageLoading;
        public event OnLogFormClosingEventHandler OnLogFormClosing;

        public delegate void OnMessageErrorHandler(string sMessage, Exception ex);
        public delegate void OnMessageLoadingHandler(string sMessage, bool finished);
        public delegate void OnLogFormClosingEventHandler();

        #region [ Variables ]

        private AbstractLogger _Logger;
        private string labelLoading = String.Empty;
        private bool bFinished = false;
        private bool bLoading = false;
        /// <summary>
        /// Holds the row range for the current file: index 0 is the start row and index 1 the row
        /// count. Logger_OnFindDatetimeLog sets it, and FillLogs passes it to ChangeGrid when index
        /// 1 is above -1.
        /// </summary>
        private int[] iTotalRows = new int[2];

        /// <summary>
        /// These defaults are replaced in the constructor. LoggedDays in Load uses the min and max
        /// as the search window and chk as the date to select.
        /// </summary>
        private DateTime
            minDateSearch = DateTime.MinValue
            , chkDateSearch = DateTime.MinValue
            , maxDateSearch = DateTime.Today;

        #endregion

        public AbstractLogger Logger
        {
            // Only replaces the field; unlike the constructor, it does not call Initialize on the
            // preview, calendar or grid.
            set { _Logger = value; }
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="sText">Title</param>
        /// <param name="sIcon">Form Icon</param>
        /// <param name="dStarting">Start Date</param>
        /// <param name="alLogger">Logger</param>
        public LogForm(String sText, Icon sIcon, DateTime dStarting, AbstractLogger alLogger)
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Runs after InitializeComponent because its setters reach into gFilters, gCalendar,
            // gGrid and gPreview, which must already exist.
            InitializeLanguage();

            this.Text = sText;
            if (sIcon == null) this.Icon = TelneRel.Properties.Resources.previmg;
            else this.Icon = sIcon;

            _Logger             = alLogger;
            gPreview.Initialize(_Logger);
            gCalendar.Initialize(_Logger);
            gGrid.Initialize(_Logger);

            // Say the start falls on day 15 of the current 30-day month. Then min is day 1 and max
            // is day 30. Day 30 is after today, so min moves back to day 1 of the previous month
            // and max becomes today. For a past month the window is just that whole month.
            this.chkDateSearch = dStarting;
            this.minDateSearch = new DateTime(chkDateSearch.Year, chkDateSearch.Month, 1);
            this.maxDateSearch = new DateTime(chkDateSearch.Year, chkDateSearch.Month, System.DateTime.DaysInMonth(chkDateSearch.Year, chkDateSearch.Month));
            if (this.maxDateSearch < this.minDateSearch) this.maxDateSearch = this.minDateSearch;
            if (this.maxDateSearch > DateTime.Today) 
            {
                this.minDateSearch = this.minDateSearch.AddMonths(-1);
                this.maxDateSearch = System.DateTime.Today;
            }

            
        }

        private void InitializeLanguage()
        {
            // Each Push pairs an English key with a setter that writes the translated text into a
            // header or the form title.
            Translator.Instance.Push<String>(x => this.gFilters.ValuesPrimary.Heading = Translator.Instance.T(x), "Filters");
            Translator.Instance.Push<String>(x => this.gFilters.ValuesSecondary.Heading = Translator.Instance.T(x), "Filter log file for log types");
            Translator.Instance.Push<String>(x => this.gCalendar.ValuesPrimary.Heading = Translator.Instance.T(x), "Calendar");
            Translator.Instance.Push<String>(x => this.gGrid.ValuesPrimary.Heading = Translator.Instance.T(x), "Log");
            Translator.Instance.Push<String>(x => this.gPreview.ValuesPrimary.Heading = Translator.Instance.T(x), "Show Logs");
            Translator.Instance.Push<String>(x => this.Text = Translator.Instance.T(x), "Logs");
            
        }

        #region [ Public Methods ]

        /// <summary>
        /// Apply Filters
        /// </summary>
        /// <param name="types">Type</param>
        public void ApplyFilters(ENUM_LogType types)
        {
            // Does nothing without a logger or a filter group; otherwise the new type mask goes
            // straight to the filter group.
            if (_Logger == null) return;
            if (this.gFilters == null) return;

            this.gFilters.TypeFilters = types;
        }

        #endregion

        private void FiresMessageError(String sMessage, Exception ex)
        {
            // Raising is skipped when no one has subscribed.
            if (OnMessageError == null) return;
            OnMessageError(sMessage, ex);
        }

        private void FiresMessageLoading(String sMessage, bool ending)
        {
            // The message is stored before the subscriber check, so Wait can copy it into the
            // preview even when no one listens.
            this.labelLoading = sMessage;
            if (OnMessageLoading == null) return;
            OnMessageLoading(sMessage, ending);
        }

        #region [ Delegates ]

        private delegate void Logger_OnFileNameNull_Callback();
        /// <summary>
        /// Raised by the logger, possibly off the UI thread. Invoke re-enters this method on the UI
        /// thread and blocks the caller until the error box is closed.
        /// </summary>
        private void Logger_OnFileNameNull()
        {      
            // if not the same thread, call this thread first
            if (this.InvokeRequired)
            {
                Logger_OnFileNameNull_Callback d = new Logger_OnFileNameNull_Callback(Logger_OnFileNameNull);
                this.Invoke(d);
            }
            else
            {
                TelneRel.Forms.MessageBox.Show(Translator.Instance.T("Filename is null or empty."), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        private delegate void Logger_OnFindDatetimeLog_Callback(STRUCT_DateRow sdTemp);
        /// <summary>
        /// Records where the file's rows start and how many there are, and shows the file name in
        /// the preview. When the count exceeds the grid Limit (5000 in the designer), the user is
        /// asked. For example, 12000 rows with Yes gives a count of 5000 and sets IsLimited; with
        /// No the full 12000 is kept.
        /// </summary>
        private void Logger_OnFindDatetimeLog(STRUCT_DateRow sdTemp)
        {
            if (this.InvokeRequired)
            {
                Logger_OnFindDatetimeLog_Callback d = new Logger_OnFindDatetimeLog_Callback(Logger_OnFindDatetimeLog);
                this.Invoke(d, new object[] { sdTemp });
            }
            else
            {
                // A fresh array is made so that a start row or count from an earlier file never
                // carries over.
                this.iTotalRows = new int[2];
                int iTotal = sdTemp.RowCount;
                this.iTotalRows[0] = sdTemp.StartRow;
                this.iTotalRows[1] = iTotal;
                string sFilename = sdTemp.FileName;

                this.gPreview.LogFile = sFilename;

                int iLimit = this.gGrid.Limit;
                if (iTotal > iLimit)
                {
                    if (TelneRel.Forms.MessageBox.Show(String.Format(Translator.Instance.T("This log file contains {1} rows. Would you like to load only the last {0} rows?"), iLimit, iTotal), this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == System.Windows.Forms.DialogResult.Yes)
                    {
                        this.iTotalRows[1] = iLimit;
                        this.gGrid.IsLimited = true;
                    }
                }
            }
        }

        #endregion

        
        private void CloseLoading()
        {
            this.bFinished = true;
            FiresMessageLoading(Translator.Instance.T("Search logged days finished."), bFinished);
        }

        private void StartLoading()
        {
            // BeginInvoke needs a window handle, so before the handle is created nothing is
            // queued.
            if (!this.IsHandleCreated) return;
            this.bFinished = true;
            this.BeginInvoke(new WaitEmptyCallback(Wait));
        }

        delegate void WaitEmptyCallback();
        /// <summary>
        /// Loops on the UI thread until the preview is gone, the form is being disposed or already
        /// is, or bFinished is true. Each pass waits 1 ms and copies labelLoading into the preview.
        /// Errors are only written to the console.
        /// </summary>
        private void Wait()
        {
            try
            {
                if (this.InvokeRequired)
                {
                    this.BeginInvoke(new WaitEmptyCallback(Wait));
                }
                else
                {
                    do
                    {
                        if (this.gPreview == null) break;
                        if (this.Disposing) break;
                        if (this.IsDisposed) break;
                        if (this.bFinished) break;

                        TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1);
                        this.gPreview.Preview = this.labelLoading;
                    } while (!this.bFinished);
                }
            }
            catch(Exception e)
            {
                Console.WriteLine("Error: " + e.Message);
            }
        }
        /// <summary>
        /// Clears the grid with Reset(false) and empties the preview. A non-null list is then shown
        /// in full, from row 0 to Count; a null list leaves the grid empty.
        /// </summary>
        private void ApplyFilters(List<STRUCT_Log> logs)
        {
            gGrid.Reset(false);
            gPreview.Preview = String.Empty;

            if (logs != null)
            {
                this.StartLoading();
                gGrid.ChangeGrid(logs, 0, logs.Count);

                this.CloseLoading();
            }
        }

        private void LogForm_Load(object sender, EventArgs e)
        {
            // if is null will not able
            if (_Logger == null) return;

            // Lancia il pannello di attesa
            this.StartLoading();

            // set the minimum size of form
            this.MinimumSize = this.Size;

            FiresMessageLoading(Translator.Instance.T("Searching logged days..."), false);

            // Subscribing comes before LoggedDays, so an event the logger raises while the
            // calendar searches is already handled.
            _Logger.OnFileNameNull += new AbstractLogger.OnFileNameNullEventHandler(Logger_OnFileNameNull);
            _Logger.OnFindDatetimeLog += new AbstractLogger.OnFindDatetimeLogHandler(Logger_OnFindDatetimeLog);
            
            gCalendar.LoggedDays(minDateSearch, maxDateSearch, chkDateSearch);

            // Termina e chiude il pannello di attesa
            this.CloseLoading();

        }
        private void LogForm_Resize(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// Removing with new delegate instances works because delegates compare equal by target and
        /// method. The outside closing event fires after the logger handlers are detached.
        /// </summary>
        private void LogForm_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {

            if (_Logger != null)
            {
                _Logger.OnFileNameNull -= new AbstractLogger.OnFileNameNullEventHandler(Logger_OnFileNameNull);
                _Logger.OnFindDatetimeLog -= new AbstractLogger.OnFindDatetimeLogHandler(Logger_OnFindDatetimeLog);
            }

            if (OnLogFormClosing == null) return;
            OnLogFormClosing();
            
        } 

        /// <summary>
        /// A non-null list enables the commands and filters, fills the grid and shows the range
        /// found by Logger_OnFindDatetimeLog. A null list blanks the preview, disables the commands
        /// and filters and resets the grid with Reset(true).
        /// </summary>
        private void FillLogs(List<STRUCT_Log> _slLogRow)
        {
            if (_slLogRow != null)
            {
                gPreview.CommandEnabled(ButtonEnabled.True);
                gGrid.CommandEnabled(ButtonEnabled.True);

                this.gFilters.TypeFiltersEnabled = true;
                this.gFilters.ApplicationFiltersEnabled = true;

                gGrid.FillRows(_slLogRow);

                if (this.iTotalRows[1] > -1)    // the log file needs limits
                    gGrid.ChangeGrid(_slLogRow, this.iTotalRows[0], this.iTotalRows[1]);
                else
                    gGrid.ChangeGrid(_slLogRow, 0, _slLogRow.Count);

                // The filter group is seeded from the same list, so later filter clicks work on
                // these entries.
                gFilters.Initialize(_slLogRow);
            }
            else
            {
                gPreview.Preview = String.Empty;
                gPreview.CommandEnabled(ButtonEnabled.False);
                gGrid.CommandEnabled(ButtonEnabled.False);
                gGrid.Reset(true);

                this.gFilters.TypeFiltersEnabled = false;
                this.gFilters.ApplicationFiltersEnabled = false;
            }

            _slLogRow = null;
        }

        #region [ Handlers ]

        /// <summary>
        /// bLoading blocks a second date change while a load runs. The finally clears it even if
        /// createStructs throws; the exception still rises to the caller.
        /// </summary>
        private void calendarLog_DateChanged(DateRangeEventArgs e)
        {
            if (bLoading) return;
            
            
            // The limit flag is cleared first, so whether the new file is limited depends only on
            // the answer given in Logger_OnFindDatetimeLog for that file.
            this.gGrid.IsLimited = false;
            this.gPreview.Preview = String.Empty;

            bLoading = true;
            try
            {
                List<STRUCT_Log> LogList = _Logger.createStructs(e.Start);

                this.StartLoading();
                FillLogs(LogList);
                LogList = null;
                this.CloseLoading();
            }
            finally
            {
                bLoading = false;
            }
        }

        private void Filters_ItemCheck(List<STRUCT_Log> logs)
        {
            this.ApplyFilters(logs);
        }
        private void Calendar_CalendarFindingDateProgress(String sMessage)
        {
            FiresMessageLoading(sMessage, false);
        }
        private void Grid_GridCellChanged(DataGridViewSelectedCellCollection cells, String sLabel)
        {
            if (this.gPreview == null) return;
            // The grid supplies the label for the selected cells; the preview simply shows it.
            this.gPreview.Preview = sLabel;
        }
        private void Grid_GridFillingProgress(String sMessage)
        {
            FiresMessageLoading(sMessage, false);
        }

        /// <summary>
        /// Reloads entries for the given file name. Any exception is swallowed, so a failed reload
        /// leaves the grid as it was. bLoading is set meanwhile, so calendar date changes are
        /// ignored during the reload.
        /// </summary>
        private void Grid_GridNeedRefresh(String filename)
        {
            if (_Logger == null) return;

            bLoading = true;
            try 
            {
                FillLogs(_Logger.createStructs(filename));
            } 
            catch 
            { 
            } 
            finally 
            {   
                bLoading = false;
            }

        }

        
        #endregion

    }
}

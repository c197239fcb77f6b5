/*
 * A Krypton header group that shows log entries in a read-only grid and can poll the selected log
 * file for changes. ChangeGrid trims the list it is given, orders it newest first by Datetime,
 * binds it, and reports the selected row through GridCellChanged. The full list passed to FillRows
 * is used only for the total in the header description. Initialize attaches an AbstractLogger,
 * whose file events set the file to poll. While the watch button is checked, throttled logger
 * ticks compare that file's last-write time and raise GridNeedRefresh when it advances. Logger
 * callbacks are re-invoked on the UI thread before they touch any field.
 */
namespace TelneRel.Logger
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.IO;
    using System.Linq;
    using System.Windows.Forms;
    using System.ComponentModel;
    using ComponentFactory.Krypton.Toolkit;
    using TelneRel.Properties;

    public partial class GroupGrid : KryptonHeaderGroup
    {
        /// <summary>
        /// The logger whose events this grid subscribes to. Initialize unsubscribes the previous
        /// one before replacing it.
        /// </summary>
        private AbstractLogger _Logger = null;

        /// <summary>
        /// Only its Count is read, as the bracketed total in the header description.
        /// </summary>
        private List<STRUCT_Log> _slLogRow = null;
        /// <summary>
        /// Maximum number of rows kept by ChangeGrid when IsLimited is set. Extra entries are
        /// removed from the front of the list.
        /// </summary>
        private int iMaxLimit = 5000;
        /// <summary>
        /// SelectionChanged forwards GridCellChanged only while this is true. Reset clears it, and
        /// a cell click or a ChangeGrid that binds rows sets it.
        /// </summary>
        private bool bLabel = false;
        /// <summary>
        /// Snapshot of _Logger.IsActive taken in InitTick. When true, EnableTick and DisableTick
        /// only add or remove the OnTick handler and never start or stop the logger.
        /// </summary>
        private bool isLoggerActive = false;
        /// <summary>
        /// The first number in the header description, set by ChangeGrid and cleared by Reset.
        /// </summary>
        private int iFilter = 0;
        /// <summary>
        /// OLE Automation date of the last tick that passed the throttle in Logger_OnTick.
        /// </summary>
        private double dUtcTick = 0;
        /// <summary>
        /// Minimum spacing between processed ticks, in milliseconds. Logger_OnTick turns it into
        /// days for comparison with OA dates.
        /// </summary>
        private double msecInterval = 1000; //1 sec
        /// <summary>
        /// File polled on each tick. It is set by OnFindDatetimeLog and cleared by OnFileNameNull,
        /// and ticks return at once while it is empty.
        /// </summary>
        private string lastFilename = String.Empty;
        /// <summary>
        /// Last-write time already seen, as an OA date. Zero means there is no baseline yet, so the
        /// next poll only records the time and raises no refresh.
        /// </summary>
        private double lastUtcFilename = (double)0;
        /// <summary>
        /// Keeps a tick from polling again while a previous poll, including its GridNeedRefresh
        /// handlers, is still running.
        /// </summary>
        private bool bRunning = false;

        /// <summary>
        /// Raised with the grid's selected cells and the text returned by GetRowLabel.
        /// </summary>
        public delegate void GridCellChangedHandler(DataGridViewSelectedCellCollection cells, string sLabel);
        public event GridCellChangedHandler GridCellChanged;

        public delegate void GridFillingProgressHandler(string sMessage);
        public event GridFillingProgressHandler GridFillingProgress;

        /// <summary>
        /// Raised with the polled file name when that file's last-write time moves past the
        /// recorded one.
        /// </summary>
        public delegate void GridNeedRefreshHandler(string filename);
        public event GridNeedRefreshHandler GridNeedRefresh;

        public GroupGrid()
        {
            InitializeComponent();
            InitializeLanguage();
        }

        private void InitializeLanguage()
        {
            // Registers tradInt under the key "Log". tradInt sets the header heading to the
            // Translator's translation of the text it receives.
            Translator.Instance.Push(tradInt, "Log");
        }

        void tradInt(string x) { ValuesPrimary.Heading = Translator.Instance.T(x); }

        /// <summary>
        /// When true, ChangeGrid caps the list at Limit instead of applying the iRow/iCount window.
        /// </summary>
        public bool IsLimited { get; set; }

        public int Limit 
        {
            get 
            {
                return iMaxLimit;
            }
            set 
            {
                iMaxLimit = value;
            }
        }

        private delegate void InitializeCallback(AbstractLogger log);
        public void Initialize(AbstractLogger log)
        {
            if (this.InvokeRequired)
            {
                InitializeCallback cb = new InitializeCallback(Initialize);
                this.Invoke(cb, new object[] { log });
            }
            else
            {
                if (_Logger != null)
                    DeInitTick();
                _Logger = log;
                if (_Logger != null) InitTick();

                this.dataGridView.EditMode = DataGridViewEditMode.EditProgrammatically;
                this.dataGridView.AutoGenerateColumns = true;
            }
        }

        /// <summary>
        /// Passing true also drops the stored list and unbinds the grid. In every case the header
        /// description is rewritten.
        /// </summary>
        public void Reset(bool bResetDataSource)
        {
            bLabel = false;
            iFilter = 0;
            if (bResetDataSource)
            {
                _slLogRow = null;
                this.dataGridView.DataSource = null;
            }
            LogCount();
        }

        /// <summary>
        /// Stores the list for the total count only. It does not rebind the grid.
        /// </summary>
        public void FillRows(List<STRUCT_Log> sl)
        {
            _slLogRow = sl;
            LogCount();
        }

        /// <summary>
        /// Trims sl in place with RemoveRange, so the caller's list is changed too. The grid stays
        /// unbound if sl is null.
        /// </summary>
        public void ChangeGrid(List<STRUCT_Log> sl, int iRow, int iCount)
        {
            try
            {
                this.dataGridView.DataSource = null;
                if (sl == null)
                    return;

                // iRow and iCount both zero means no trimming. All rows are bound and iFilter
                // becomes 0.
                if ((iRow == 0) && (iCount == 0))
                {
                    iFilter = iCount;
                }
                else if (IsLimited)
                {
                    // Example with Count 5200 and limit 5000: iDiff is 200, so the first 200
                    // entries are removed. Because 5000 is not below the limit, iFilter keeps its
                    // earlier value. It is updated only when fewer rows than the limit remain.
                    int iDiff = sl.Count - this.iMaxLimit;

                    if (iDiff > 0)
                        sl.RemoveRange(0, iDiff);
                    if (sl.Count < this.iMaxLimit)
                        iFilter = sl.Count;
                }
                else
                {
                    // iFilter records the count before the window is applied. Examples with 100
                    // entries and iCount 30: iRow 0 keeps the first 30. iRow 70 gives 70+30 ==
                    // 100, so the last 30 are kept. iRow 20 removes 20 and then trims from index
                    // 30, keeping original positions 20 to 49. Nothing is removed when Count is at
                    // most iCount.
                    iFilter = sl.Count;
                    //Filtri
                    if (sl.Count > iCount && iRow == 0)
                    {
                        int iOffset = sl.Count - iCount;
                        sl.RemoveRange(iCount, iOffset);
                    }
                    else if (sl.Count > iCount && iRow > 0)
                    {
                        int iTmp = iRow + iCount;
                        if (iTmp == sl.Count)
                        {
                            int iOffset = sl.Count - iCount;
                            sl.RemoveRange(0, iOffset);
                        }
                        else
                        {
                            sl.RemoveRange(0, iRow);
                            int iOffset = sl.Count - iCount;
                            if (iOffset > 0)
                                sl.RemoveRange(iCount, iOffset);
                        }
                    }
                }
                // The count after trimming. It decides below whether the selection is reported.
                int row = sl.Count;
                // A new list sorted newest first by Datetime is bound, so the sort order does not
                // change sl.
                this.dataGridView.DataSource = new SortableBindingList<STRUCT_Log>((IList<STRUCT_Log>)sl.OrderByDescending(s => s.Datetime).ToList());
                this.dataGridView.Columns["Datetime"].HeaderCell.SortGlyphDirection = SortOrder.Descending;
                // Column 0 is sized to its displayed content and column 3 takes the remaining
                // width. The count guards skip this when there are too few generated columns.
                if (this.dataGridView.Columns.Count > 1)
                    this.dataGridView.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells;
                if (this.dataGridView.Columns.Count > 3)
                    this.dataGridView.Columns[3].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

                foreach (DataGridViewColumn c in this.dataGridView.Columns)
                    c.SortMode = DataGridViewColumnSortMode.Automatic;

                // Binding rows opens the bLabel gate and reports the selection that binding
                // produced.
                if (row > 0)
                {
                    bLabel = true;
                    if (GridCellChanged != null)
                        GridCellChanged(this.dataGridView.SelectedCells, GetRowLabel());
                }

                LogCount();
            }
            catch
            {
            }
            finally
            {
            }
        }

        public void CommandEnabled(ButtonEnabled bEnabled)
        {
            // The designer creates this button disabled, so watching can only be switched on after
            // this call enables it.
            this.cmdWatchFolder.Enabled = bEnabled;
        }

        /// <summary>
        /// Abilitazione evento tick del Logger, quando ci sono eventuali modifiche
        /// </summary>
        private void InitTick()
        {
            // Subscribes to the logger's file events. Ticking starts only if the watch button is
            // already checked.
            if (_Logger == null) return;

            isLoggerActive = _Logger.IsActive;
            _Logger.OnFindDatetimeLog +=new AbstractLogger.OnFindDatetimeLogHandler(Logger_OnFindDatetimeLog);
            _Logger.OnFileNameNull += new AbstractLogger.OnFileNameNullEventHandler(Logger_OnFileNameNull);
            if (this.cmdWatchFolder.Checked == ButtonCheckState.Checked)
                EnableTick();
        }

        /// <summary>
        /// Also called from Dispose. Removing through a new delegate works because delegates to the
        /// same target and method compare equal.
        /// </summary>
        private void DeInitTick()
        {
            if (_Logger == null) return;

            _Logger.OnFindDatetimeLog -= new AbstractLogger.OnFindDatetimeLogHandler(Logger_OnFindDatetimeLog);
            _Logger.OnFileNameNull -= new AbstractLogger.OnFileNameNullEventHandler(Logger_OnFileNameNull);
            DisableTick();
        }

        private void LogCount()
        {
            int iCount = 0;
            if (_slLogRow != null)
                iCount = _slLogRow.Count;

            // Example: iFilter 30 with 100 stored entries gives "30 (100)".
            this.ValuesPrimary.Description = iFilter.ToString() + " (" + iCount.ToString() + ")";
        }

        /// <summary>
        /// Returns the text of the fourth entry in SelectedCells. It returns an empty string when
        /// fewer than four cells are selected or that value is null.
        /// </summary>
        private string GetRowLabel()
        {
            string sResult = string.Empty;
            if (dataGridView == null) return sResult;
            if (this.dataGridView.SelectedCells == null) return sResult;
            if (this.dataGridView.SelectedCells.Count < 4) return sResult;
            if (this.dataGridView.SelectedCells[3].Value == null) return sResult;
            sResult = this.dataGridView.SelectedCells[3].Value.ToString();
            return sResult;
        }

        /// <summary>
        /// UtcTick: Anche se non ci sono modifiche confronta la data di ultima scrittura (<see cref="File.GetLastWriteTimeUtc"/>)
        /// può aver subito modifiche e quindi dare una nuova ricerca sul file o perchè sono di più le righe o perchè sono di meno
        /// Il controllo viene fatto chiamando un evento di eventuli modifiche sui file
        /// </summary>
        /// <param name="utc"></param>
        private void Logger_OnTick(DateTime utc)
        {
            if (_Logger == null) return;
            if (String.IsNullOrEmpty(lastFilename)) return;

            // The checks are repeated on each path because the fields can change before the
            // marshalled call runs. Exceptions from Invoke are swallowed.
            if (this.InvokeRequired)
            {
                if (_Logger == null) return;
                if (String.IsNullOrEmpty(lastFilename)) return;
                try
                {
                    Logger_OnTick_Callback d = new Logger_OnTick_Callback(Logger_OnTick);
                    this.Invoke(d, new object[] { utc });
                }
                catch
                {
                }
            }
            else
            {
                if (_Logger == null) return;
                if (String.IsNullOrEmpty(lastFilename)) return;

                // OA dates count days, and 8.64e7 is the number of milliseconds in a day. With
                // 1000 ms the threshold is about 1.157e-5 days, so a tick 0.5 s (about 5.8e-6)
                // after the last one is skipped.
                if (utc.ToOADate() - dUtcTick < msecInterval / (double)8.64e+7) //86400000
                    return;

                // The throttle time is updated before the bRunning check, so a tick rejected as
                // re-entrant still restarts the interval.
                dUtcTick = utc.ToOADate();
                double dUtcLastWrite = (double)0;
                if (bRunning) return;
                try
                {
                    bRunning = true;
                    // Any exception while reading the time is swallowed, and the tick ends without
                    // a refresh.
                    dUtcLastWrite = File.GetLastWriteTimeUtc(lastFilename).ToOADate();
                    if (lastUtcFilename <= (double)0)
                        lastUtcFilename = dUtcLastWrite;
                    // Only a strictly newer write time triggers a refresh, and that time becomes
                    // the new baseline.
                    if (dUtcLastWrite > lastUtcFilename)
                    {
                        lastUtcFilename = dUtcLastWrite;
                        if (GridNeedRefresh != null)
                            GridNeedRefresh(lastFilename);
                    }
                }
                catch
                {
                    dUtcLastWrite = (double)0;
                }
                finally
                {
                    bRunning = false;
                }
            }
        }

        /// <summary>
        /// Cambiata Data del file selezionato
        /// </summary>
        private void Logger_OnFindDatetimeLog(STRUCT_DateRow sdTemp)
        {
            if (InvokeRequired)
            {
                Logger_OnFindDatetimeLog_Callback cb = new Logger_OnFindDatetimeLog_Callback(Logger_OnFindDatetimeLog);
                Invoke(cb, new object[] { sdTemp });
            }
            else
            {
                // A newly selected file clears the baseline, so its first poll only records the
                // time.
                lastFilename = sdTemp.FileName;
                lastUtcFilename = (double)0;
            }
        }

        /// <summary>
        /// Nessun file selezionato
        /// </summary>
        private void Logger_OnFileNameNull()
        {
            if (InvokeRequired)
            {
                Logger_OnFileNameNull_Callback cb = new Logger_OnFileNameNull_Callback(Logger_OnFileNameNull);
                Invoke(cb);
            }
            else
            {
                // With no file name set, later ticks return before reading anything.
                lastFilename = string.Empty;
                lastUtcFilename = (double)0;
            }
        }

        private void EnableTick()
        {
            if (_Logger == null) return;

            // Start(null) runs only if the logger was not already active when InitTick took its
            // snapshot.
            _Logger.OnTick += new AbstractLogger.OnTickEventHandler(Logger_OnTick);
            if (isLoggerActive // stato del logger è attivo, quindi il gridview è già in esecuzione
                )
                return;
            _Logger.Start(null);
        }

        private void DisableTick()
        {
            if (_Logger == null) return;

            // Stop is skipped when the logger was already active at InitTick, leaving it running
            // as it was found.
            _Logger.OnTick -= new AbstractLogger.OnTickEventHandler(Logger_OnTick);
            if (isLoggerActive // stato del logger è attivo, quindi il gridview è già in esecuzione
                )
                return;
            _Logger.Stop();
        }


        private void dataGridView_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // A user click opens the gate used by SelectionChanged and reports the clicked row.
            bLabel = true;
            if (GridCellChanged != null)
                GridCellChanged(this.dataGridView.SelectedCells, GetRowLabel());
        }

        private void dataGridView_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex < 0)
                return;
            if (e.RowIndex < 0)
                return;

            // Only the column bound to Datetime is reformatted. Header cells (index below 0) are
            // skipped above.
            if (this.dataGridView.Columns[e.ColumnIndex].DataPropertyName == "Datetime")
            {
                ShortFormDateFormat(e);
            }
        }

        private void ShortFormDateFormat(DataGridViewCellFormattingEventArgs formatting)
        {
            if (formatting.Value == null)
                return;

            try
            {
                DateTime myDate = Convert.ToDateTime(formatting.Value);
                // Shows the culture's short date, then the TimeSpan's hours 00-23 with minutes,
                // seconds and milliseconds. For example, 14:05:09.123 is shown after the date as
                // "14:05:09.123".
                formatting.Value = string.Format("{0:d}", myDate) + " "
                   + string.Format("{0:hh\\:mm\\:ss\\.fff}", myDate.TimeOfDay);
                formatting.FormattingApplied = true;
            }
            catch (FormatException)
            {
                // Set to false in case there are other handlers interested trying to
                // format this DataGridViewCellFormattingEventArgs instance.
                formatting.FormattingApplied = false;
            }
        }

        private void dataGridView_SelectionChanged(object sender, EventArgs e)
        {
            // Selection changes raised before the gate is opened send nothing. Exceptions from
            // handlers are written to the console.
            if (!bLabel) return;
            if (this.dataGridView.SelectedCells == null)
                return;

            try
            {
                if (GridCellChanged != null)
                    GridCellChanged(this.dataGridView.SelectedCells, GetRowLabel());
            }
            catch (System.Exception ew)
            {
                System.Console.WriteLine("Ecc: " + ew.Message);
            }
        }

        private void dataGridView_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.ColumnIndex < 0)
                return;

            Cursor.Current = Cursors.WaitCursor;
            DataGridViewColumn newColumn = this.dataGridView.Columns[e.ColumnIndex];
            // The direction comes from the grid's current SortOrder. Ascending stays ascending,
            // and None or Descending gives descending.
            ListSortDirection sortDirection = (this.dataGridView.SortOrder == SortOrder.Ascending ? ListSortDirection.Ascending : ListSortDirection.Descending);
            this.dataGridView.Sort(newColumn, sortDirection);
            newColumn.HeaderCell.SortGlyphDirection = sortDirection == ListSortDirection.Ascending ? SortOrder.Ascending : SortOrder.Descending;
            newColumn = null;

            Cursor.Current = Cursors.Default;
        }

        private void dataGridView_RowPrePaint(object sender, DataGridViewRowPrePaintEventArgs e)
        {
            if (e.RowIndex < 0)
                return;

            DataGridViewRow row = this.dataGridView.Rows[e.RowIndex];
            if (row == null || row.DataBoundItem == null) return;
            STRUCT_Log log = (STRUCT_Log)row.DataBoundItem;

            // Error and exception rows logged by "Logger_ItSelf" are violet. Other errors are red
            // and other exceptions dark red. Warnings are orange and NONE is blue, while other
            // types keep their existing colour.
            if (log.LogType.Equals(ENUM_LogType.ERROR) || log.LogType.Equals(ENUM_LogType.EXCEPTION))
            {
                if (log.Application.Equals("Logger_ItSelf"))
                    row.DefaultCellStyle.ForeColor = Color.Violet;
                else if (log.LogType.Equals(ENUM_LogType.ERROR))
                    row.DefaultCellStyle.ForeColor = Color.Red;
                else if (log.LogType.Equals(ENUM_LogType.EXCEPTION))
                    row.DefaultCellStyle.ForeColor = Color.DarkRed;
            }
            else if (log.LogType.Equals(ENUM_LogType.WARNING))
                row.DefaultCellStyle.ForeColor = Color.DarkOrange;
            else if (log.LogType.Equals(ENUM_LogType.NONE))
                row.DefaultCellStyle.ForeColor = Color.Blue;
        }

        private void cmdWatchFolder_Click(object sender, EventArgs e)
        {
            // Without a logger the button is forced back to unchecked, so nothing is subscribed.
            if (_Logger == null)
            {
                this.cmdWatchFolder.Checked = ButtonCheckState.Unchecked;
            }
            else
            {
                if (this.cmdWatchFolder.Checked == ButtonCheckState.Checked)
                    EnableTick();
                else
                    DisableTick();
            }

            // The tooltip follows the state the button ends in.
            this.cmdWatchFolder.ToolTipBody = cmdWatchFolder.Checked == ButtonCheckState.Unchecked ? "Enable autoupdate Logs" : "Disabled autoupdate Logs";
        }

        public bool EnableWatchLogs 
        {
            get 
            {
                if (this.cmdWatchFolder == null) return false;
                return (this.cmdWatchFolder.Checked == ButtonCheckState.Checked);
            }
        }

        // --- Events
        private delegate void Logger_OnTick_Callback(DateTime utc);
        /// <summary>
        /// Used to re-invoke handlers on the UI thread through Invoke.
        /// </summary>
        private delegate void Logger_OnFindDatetimeLog_Callback(STRUCT_DateRow sdTemp);
        private delegate void Logger_OnFileNameNull_Callback();
    }
}

/*
 * Logger that keeps its entries in text files under RootFolder and writes them through LeWriter,
 * with IsBackground set. It builds file paths from a name format plus the extension and opens a
 * LogForm either modally or modelessly. It also finds the file and the row range that hold a given
 * day by scanning the folder's files.
 */
using System;
using System.Text;

using System.Linq;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using TelneRel.Functions.File;


namespace TelneRel.Logger
{
    public class SingleFileLoggerLE : TelneRel.Logger.AbstractLogger
    {
        /// <summary>
        /// Reset to empty at the start of each getFileFromDate call.
        /// </summary>
        private string sFile = string.Empty;
        public SingleFileLoggerLE()
        {
            IsBackground = true;
            LogWriter = new LeWriter();
            FileExtension = "log";
        }
        /// <summary>
        /// Example: RootFolder logs with format main gives logs\main.log; the extension is appended
        /// even if the format already ends in one.
        /// </summary>
        protected override string GetRealFile(string sFileNameFormat)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(System.IO.Path.Combine(RootFolder, sFileNameFormat));
            sb.Append(".");
            sb.Append(FileExtension);
            return sb.ToString();
        }
        protected override void PurgeOldLogs(DateTime dtLogDay)
        {

        }
        /// <summary>
        /// When shown modally, the form is set TopMost and is disposed once ShowDialog returns.
        /// When shown modelessly, it stays open, and its closing event is passed through
        /// f_OnLogFormClosing to sendLogFormClosing.
        /// </summary>
        public override void ShowInfoForm(string sText, Icon icon, DateTime dStarting, bool ShowDialog)
        {
            var logForm = new LogForm(sText, icon, dStarting, this);
            if (ShowDialog)
            {
                logForm.TopMost = true;
                logForm.ShowDialog();
                logForm.Dispose();
                logForm = null;
            }
            else
            {
                logForm.OnLogFormClosing += f_OnLogFormClosing;
                logForm.Show();
            }
        }
        /// <summary>
        /// The shorter overloads fill in defaults down this chain: missing text becomes
        /// string.Empty, a missing icon becomes null and a missing start time becomes DateTime.Now.
        /// </summary>
        public override void ShowInfoForm(string sText, Icon icon, bool ShowDialog)
        {
            ShowInfoForm(sText, icon, DateTime.Now, ShowDialog);
        }

        public override void ShowInfoForm(string sText, bool ShowDialog)
        {
            ShowInfoForm(sText, null, ShowDialog);
        }
        public override void ShowInfoForm(bool ShowDialog)
        {
            ShowInfoForm(string.Empty, ShowDialog);
        }

        private void f_OnLogFormClosing()
        {
            sendLogFormClosing();
        }
        /// <summary>
        /// Scans only the top level of RootFolder for names ending in Application plus the
        /// extension, such as *app.log for application app, and calls findDateinText on each file
        /// in turn. The first file whose second result is above -1 fills the row with its name,
        /// start row and row count. With no match, the default row comes back with a null name and
        /// zero counts. Directory.GetFiles throws if RootFolder does not exist.
        /// </summary>
        public override STRUCT_DateRow getFileFromDate(DateTime dtLogDay)
        {
            int[] i = new int[2];
            CurrentFolder = RootFolder;
            StringBuilder sb = new StringBuilder();

            sFile = string.Empty;
            STRUCT_DateRow row = new STRUCT_DateRow();
            string sFilter = "*" + Application + "." + FileExtension;
            string[] files = Directory.GetFiles(RootFolder, sFilter, SearchOption.TopDirectoryOnly);
            if (files != null)
            {
                for (int l = 0; l < files.Length; l++)
                {
                    i = findDateinText(dtLogDay, files[l]);
                    if (i[1] > -1)
                    {

                        row.FileName = files[l];
                        row.StartRow = i[0];
                        row.RowCount = i[1];
                        break;
                    }

                }
            }
            return row;
        }

    }
    /// <summary>
    /// Location of one day's entries: the file, its first row and the number of rows. The
    /// constructor takes the row count before the start row.
    /// </summary>
    public struct STRUCT_DateRow
    {
        private string _sFileName;
        private int _iRow;
        private int _iStart;
        public string FileName
        {
            get { return _sFileName; }
            set { _sFileName = value; }
        }
        public int RowCount
        {
            get { return _iRow; }
            set { _iRow = value; }
        }
        public int StartRow
        {
            get { return _iStart; }
            set { _iStart = value; }
        }
        public STRUCT_DateRow(string sFName, int irow, int istart)
        {
            _sFileName = sFName;
            _iRow = irow;
            _iStart = istart;
        }
    }
}

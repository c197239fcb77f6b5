/*
 * Logger that stores files in one folder per year under RootFolder, writing with LeWriter to files
 * with the "log" extension. Writes go to the folder of the current year. Lookups by day search
 * every file in that day's year folder for lines carrying the date.
 */
using System;
using System.Text;
using TelneRel.Functions.SystemInfo;
using TelneRel.Functions.File;
using System.IO;
using TelneRel.Forms;
using System.Windows.Forms;

namespace TelneRel.Logger {
    public class YearLoggerLE : HierarchicalFileLoggerLE {
        private string sFile = string.Empty;

        public YearLoggerLE()
            : base() {
            this.IsBackground = true;
            this.LogWriter = new LeWriter();
            this.FileExtension = "log";
        }

        protected override string GetRealFile(string sFileNameFormat) {
            string sYear = DateTime.Now.Year.ToString();

            // The year comes from the current date, not from the entry, and the folder is created
            // when missing. The result is the folder plus the formatted name plus '.' and
            // FileExtension.
            string sFolder = Path.Combine(this.RootFolder, sYear);
            if (!Directory.Exists(sFolder))
                Directory.CreateDirectory(sFolder);
            StringBuilder sb = new StringBuilder();
            sb.Append(Path.Combine(sFolder, sFileNameFormat));
            sb.Append('.');
            sb.Append(this.FileExtension);

            return sb.ToString();
        }

        /// <summary>
        /// Returns the first file, in Directory.GetFiles order, that has a line with the day's
        /// date, together with its start row and count. The row is empty when the year folder or a
        /// match is missing. CurrentFolder is set whenever the year folder exists, even if no file
        /// matches.
        /// </summary>
        public override STRUCT_DateRow getFileFromDate(DateTime dtLogDay) {
            int[] dayRows;
            this.sFile = string.Empty;
            STRUCT_DateRow sdTemp = new STRUCT_DateRow();

            string sYearDir = Path.Combine(this.RootFolder, dtLogDay.ToString("yyyy"));
            if (Directory.Exists(sYearDir)) {
                this.CurrentFolder = sYearDir;
                var sfiles = Directory.GetFiles(sYearDir);
                for (var x = 0; x < sfiles.Length; x++) {
                    dayRows = this.findDateinText(dtLogDay, sfiles[x]);
                    if (dayRows[1] > -1) {
                        sdTemp.FileName = sfiles[x];
                        sdTemp.StartRow = dayRows[0];
                        sdTemp.RowCount = dayRows[1];
                        break;
                    }
                }
            }
            return sdTemp;
        }
    }
}

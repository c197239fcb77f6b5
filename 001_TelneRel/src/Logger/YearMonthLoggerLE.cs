using System;
using System.IO;
using System.Text;

namespace TelneRel.Logger {
    /// <summary>
    /// Writes into a RootFolder\yyyy\MM folder for the current month; reading back scans every
    /// file of the day's month folder for the date.
    /// </summary>
    public class YearMonthLoggerLE : HierarchicalFileLoggerLE {

        public YearMonthLoggerLE()
            : base() {
            this.IsBackground = true;
            this.LogWriter = new LeWriter();
            this.FileExtension = "log";
        }

        /// <summary>The folder of a day below RootFolder.</summary>
        protected virtual string DayFolder(DateTime dt) {
            return Path.Combine(this.RootFolder, dt.ToString("yyyy"), dt.ToString("MM"));
        }

        protected override string GetRealFile(string sFileNameFormat) {
            string sFolder = this.DayFolder(DateTime.Now);
            if (!Directory.Exists(sFolder))
                Directory.CreateDirectory(sFolder);
            StringBuilder sb = new StringBuilder();
            sb.Append(Path.Combine(sFolder, sFileNameFormat));
            sb.Append('.');
            sb.Append(this.FileExtension);
            return sb.ToString();
        }

        /// <summary>
        /// The first file in the day's folder containing the date; the folder is set as
        /// CurrentFolder even when no file matches.
        /// </summary>
        public override STRUCT_DateRow getFileFromDate(DateTime dtLogDay) {
            STRUCT_DateRow sdTemp = new STRUCT_DateRow();
            string sDir = this.DayFolder(dtLogDay);
            if (!Directory.Exists(sDir))
                return sdTemp;
            this.CurrentFolder = sDir;
            foreach (string sFile in Directory.GetFiles(sDir)) {
                int[] dayRows = this.findDateinText(dtLogDay, sFile);
                if (dayRows[1] > -1) {
                    sdTemp.FileName = sFile;
                    sdTemp.StartRow = dayRows[0];
                    sdTemp.RowCount = dayRows[1];
                    break;
                }
            }
            return sdTemp;
        }
    }
}

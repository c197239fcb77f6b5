/*
 * Logger base for layouts that keep logs in subfolders of RootFolder named by a number such as a
 * year. It deletes numbered subfolders older than MaxKeepYears and opens LogForm viewers for the
 * logger. The shorter ShowInfoForm overloads fill in defaults and end in the four-argument
 * version.
 */
using System;
using TelneRel.Forms;
using System.Windows.Forms;
using System.Drawing;
using System.IO;

namespace TelneRel.Logger {
    public abstract class HierarchicalFileLoggerLE : AbstractLogger {
        protected override void PurgeOldLogs(DateTime dtLogDay) {
            if (string.IsNullOrEmpty(this.RootFolder))
                return;
            // Subfolders named by an integer no greater than the cutoff year minus one are deleted
            // with their contents. Example: with MaxKeepYears 2 and a day in year Y, dtDelete
            // falls in Y - 2, so folders Y - 3 and below are removed. Non-numeric names are
            // skipped and delete errors are ignored.
            DateTime dtDelete = dtLogDay.AddYears(-this.MaxKeepYears);
            int iDate = dtDelete.Year - 1;
            try {
                string[] sLogDays = Directory.GetDirectories(this.RootFolder);
                if (sLogDays == null)
                    return;
                for (var x = 0; x < sLogDays.Length; x++) {
                    string sFullFolder = sLogDays[x];
                    int iFDate = 0;
                    string sSubFolder = Path.GetFileName(sFullFolder);
                    if (string.IsNullOrEmpty(sSubFolder)) continue;
                    if (Int32.TryParse(sSubFolder, out iFDate) == false) continue;
                    if (iFDate > iDate) continue;

                    try {
                        Directory.Delete(sFullFolder, true);
                    } catch {
                    }
                }
            } catch {
            }
        }

        public override void ShowInfoForm(string sText, Icon icon, DateTime dStarting, bool ShowDialog) {
            if (ShowDialog) {
                // A modal form is shown topmost and disposed by the using block after it closes.
                // Display errors are logged through AddLog as EXCEPTION entries.
                using (LogForm f = new LogForm(sText, icon, dStarting, this)) {
                    try {
                        f.TopMost = true;
                        f.ShowDialog();
                    } catch (Exception ex) {
                        this.AddLog(ENUM_LogType.EXCEPTION, "ShowInfoForm - Error: " + ex.Message);
                    }
                }
            } else {
                // A non-modal form is left open and not disposed here. Its closing is forwarded
                // through sendLogFormClosing to this logger's OnLogFormClosing subscribers.
                LogForm f = new LogForm(sText, icon, dStarting, this);
                f.OnLogFormClosing += f_OnLogFormClosing;
                try {
                    f.Show();
                } catch (Exception ex) {
                    this.AddLog(ENUM_LogType.EXCEPTION, "ShowInfoForm - Error: " + ex.Message);
                }
            }
        }

        public override void ShowInfoForm(string sText, Icon icon, bool ShowDialog) {
            this.ShowInfoForm(sText, icon, DateTime.Now, ShowDialog);
        }

        public override void ShowInfoForm(string sText, bool ShowDialog) {
            this.ShowInfoForm(sText, null, ShowDialog);
        }

        public override void ShowInfoForm(bool ShowDialog) {
            this.ShowInfoForm(Translator.Instance.T("Log"), ShowDialog);
        }

        private void f_OnLogFormClosing() {
            this.sendLogFormClosing();
        }

        protected HierarchicalFileLoggerLE() {
        }
    }
}

using System;
using System.IO;

namespace TelneRel.Logger {
    /// <summary>
    /// Writes into a RootFolder\yyyy\MM\dd folder for the current day.
    /// </summary>
    public class YearMonthDayLoggerLE : YearMonthLoggerLE {
        protected override string DayFolder(DateTime dt) {
            return Path.Combine(base.DayFolder(dt), dt.ToString("dd"));
        }
    }
}

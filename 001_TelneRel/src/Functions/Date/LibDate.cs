using System;
using System.Globalization;

namespace TelneRel.Functions.Date
{
    /// <summary>
    /// Date formatting: dates are written day first (dd/MM/yyyy) and times as HH:mm:ss, whatever
    /// the machine's culture, so that what one machine writes another reads back.
    /// </summary>
    public static class LibDate
    {
        private const string DateFormat = "dd/MM/yyyy";
        private const string TimeFormat = "HH:mm:ss";

        public static string FormatDdMmYyyy(DateTime dt)
        {
            return dt.ToString(DateFormat, CultureInfo.InvariantCulture);
        }

        /// <summary>"dd/MM/yyyy", followed by " HH:mm:ss" when bWithTime is set.</summary>
        public static string DateToString(DateTime dt, bool bWithTime)
        {
            return dt.ToString(bWithTime ? DateFormat + " " + TimeFormat : DateFormat, CultureInfo.InvariantCulture);
        }

        /// <summary>The date and the time joined by sSeparator, e.g. "05/01/2024_14:32:00" for "_".</summary>
        public static string DateTimeToString(DateTime dt, string sSeparator)
        {
            return dt.ToString(DateFormat, CultureInfo.InvariantCulture) + sSeparator + dt.ToString(TimeFormat, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Reads what DateToString writes. A text that is no such date gives DateTime.MinValue.
        /// </summary>
        public static DateTime StringToDate(string s, bool bWithTime)
        {
            DateTime dt;
            string[] formats = bWithTime ? new[] { DateFormat + " " + TimeFormat, DateFormat + " H:mm:ss", DateFormat } : new[] { DateFormat };
            if (!string.IsNullOrEmpty(s) && DateTime.TryParseExact(s.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
                return dt;
            return DateTime.MinValue;
        }

        /// <summary>Seconds as HH:mm:ss, e.g. 3725 gives "01:02:05".</summary>
        public static string FormatHhMmSs(int seconds)
        {
            TimeSpan ts = TimeSpan.FromSeconds(seconds);
            return string.Format("{0:00}:{1:00}:{2:00}", (int)ts.TotalHours, ts.Minutes, ts.Seconds);
        }

        /// <summary>Seconds as HH:mm:ss.mmm, e.g. 3725.5 gives "01:02:05.500".</summary>
        public static string FormatHhMmSsMm(double seconds)
        {
            TimeSpan ts = TimeSpan.FromMilliseconds(Math.Round(seconds * 1000d));
            return string.Format("{0:00}:{1:00}:{2:00}.{3:000}", (int)ts.TotalHours, ts.Minutes, ts.Seconds, ts.Milliseconds);
        }
    }
}

using System;
using System.Globalization;


namespace DJProLibrary.DateTimes
{
    public static class DateTimeExtension
    {
        /// <summary>
        /// Extension method returns the weekday component from a day (0-6); Sunday = 0.
        /// Useful for display purposes. 
        /// </summary>
        /// <param name="dt">
        /// Date Time object to validate.
        /// </param>
        /// <returns>
        /// Day index
        /// </returns>
        /// Note that DayOfWeek values already possess these values by default.
        public static int Weekday(this DateTime dt)
        {
            return Weekday(dt, DayOfWeek.Sunday);
        }
        /// <summary>
        /// Extension method returns the weekday component from a day (0-6) given a starting day (first day of week).
        /// Useful for displaying weekly calendars. 
        /// </summary>
        /// <example>
        /// For DayOfWeek.Monday send DayOfWeek.Monday as first parameter or use an overload of this method
        /// with Weekday(DayOfWeek.Monday).
        /// DateTime mydt = DateTime.Now;
        /// int mydt_day = mydt.DayOfWeek;
        ///     mydt_day == 4               // True, Thursday
        /// int weekday = mydt.Weekday(DayOfWeek.Monday);
        ///     weekday == 3                // True, Thursday is 3rd day from Monday
        /// </example>
        /// <param name="dt">
        /// Date Time object to validate.
        /// </param>
        /// <param name="startOfWeek">
        /// Int32 Enum DayOfWeek as starting day of week (gotten normally from DateTime.DayOfWeek)
        /// </param>
        /// <returns>
        /// Day index
        public static int Weekday(this DateTime dt, DayOfWeek startOfWeek)
        {
            // Adding 7 before the modulo keeps the result in 0..6 when the day comes before the
            // start of the week; for example Tuesday(2) with a Monday(1) start gives 1, and
            // Sunday(0) with a Monday start gives (0-1+7)%7 = 6.
            return ((int)dt.DayOfWeek - (int)startOfWeek + 7) % 7; 
        }          
        /// <summary>
        /// Extension method returns a value indicating if a dateTime object contains
        /// values which have no logic sense for date.
        /// </summary>
        /// <param name="dt">
        /// Date Time object to validate.
        /// </param>
        /// <returns>
        /// True if object contains no valid date, false if object contains valid date.
        /// </returns>
        public static bool IsNullOrInvalid(this DateTime dt)
        {
            bool flag = false;
            // 1 January 1900 and 1 January 0001 (DateTime.MinValue) are both treated as unset
            // dates.
            if ((dt.Day == 1) && (dt.Month == 1) && (dt.Year == 1900))
                return true;
            else if ((dt.Day == 1) && (dt.Month == 1) && (dt.Year == 1))
                return true;
            else if ((dt.Day == 0 || dt.Month == 0) || (dt.Year == 0))
                return true;
            // A DateTime can never have a zero day, month or year, so the earlier checks are the
            // ones that actually fire, and everything else returns false.
            return flag;
        }
        /// <summary>
        /// Extension method returns string containing date in the format yyyyMMdd
        /// without separators: two digit day of month, two digit month and 4 digit year
        /// </summary>
        /// <param name="dt">The date we will convert</param>
        /// <returns>String containing date</returns>
        public static string ToyyyyMMdd(this DateTime dt)
        {
            // The invariant culture keeps the digits and calendar fixed whatever the machine's
            // locale is, so a date always gives eight ASCII digits such as "20240305".
            return dt.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
        }
        /// <summary>
        /// Extension method find the first data of week passed to function
        /// </summary>
        /// <param name="dayInWeek">Date of day in a week</param>
        /// <param name="firstDay">First day of week considering</param>
        /// <returns>DateTime of first day of week</returns>
        public static DateTime GetFirstDateOfWeek(this DateTime dayInWeek, DayOfWeek firstDay)
        {
            // Any time of day is dropped so the result is midnight of the first day.
            var firstDayInWeek = dayInWeek.Date;
            // This walks back at most six days; if the date already falls on firstDay it is
            // returned unchanged.
            while (firstDayInWeek.DayOfWeek != firstDay)
                firstDayInWeek = firstDayInWeek.AddDays(-1);

            return firstDayInWeek;
        }
        /// <summary>
        /// Extension method find the last data of week passed to function
        /// </summary>
        /// <param name="dayInWeek">Date of day in a week</param>
        /// <param name="firstDay">First day of week considering</param>
        /// <returns>DateTime of last day of week</returns>
        public static DateTime GetLastDateOfWeek(this DateTime dayInWeek, DayOfWeek firstDay)
        {
            // This walks forward to the date whose following day falls on the given first weekday
            // (same day if it already ends the week), giving the last day of the week.
            var lastDayInWeek = dayInWeek.Date;
            while (lastDayInWeek.AddDays(1).DayOfWeek != firstDay)
                lastDayInWeek = lastDayInWeek.AddDays(1);

            return lastDayInWeek;
        }
    }
} // End namespace DJProLibrary.DateTimes

/*
 * Holds the settings for copying table data from a source day and time to a new date range. These
 * include the target end time, the selected week days, whether records are added or replaced, and
 * whether the copy works by hour or by day. Every property is a plain get and set over its field,
 * with no checks. Nothing relates NewDayFrom to NewDayTo or validates SelectedWeekDays, so callers
 * must keep them consistent.
 */
using System;


namespace DJProLibrary
{

    public class ExchangeDataCopy
    {
        /// <summary>
        /// Add is the first member, so copyMode holds Add until it is set.
        /// </summary>
        public enum eCopyMode
        {
            Add,
            Replace
        }
        /// <summary>
        /// Hour is the first member, so copyOrigin holds Hour until it is set.
        /// </summary>
        public enum eCopyOrigin
        {
            Hour,
            Day
        }
        /// <summary>
        /// The empty constructor leaves every field at its type default: 0, null strings and
        /// DateTime.MinValue.
        /// </summary>
        private int sourceDay;
        private String sourceTime;
        private String table;
        private String tableDescription;
        private DateTime newDayFrom;
        private DateTime newDayTo;
        private String newTimeTo;
        private String selectedWeekDays;
        private eCopyMode copyMode;
        private eCopyOrigin copyOrigin;
        public ExchangeDataCopy()
        {
        }

        public int SourceDay
        {
            get { return sourceDay; }
            set { sourceDay = value; }
        }
        public String SourceTime
        {
            get { return sourceTime; }
            set { sourceTime = value; }
        }
        public String Table
        {
            get { return table; }
            set { table = value; }
        }
        public String TableDescription
        {
            get { return tableDescription; }
            set { tableDescription = value; }
        }
        public DateTime NewDayFrom
        {
            get { return newDayFrom; }
            set { newDayFrom = value; }
        }
        public DateTime NewDayTo
        {
            get { return newDayTo; }
            set { newDayTo = value; }
        }
        public String NewTimeTo
        {
            get { return newTimeTo; }
            set { newTimeTo = value; }
        }
        public String SelectedWeekDays
        {
            get { return selectedWeekDays; }
            set { selectedWeekDays = value; }
        }
        /// <summary>
        /// Aggiunta/Sostituzione record
        /// </summary>
        public eCopyMode CopyMode
        {
            get { return copyMode; }
            set { copyMode = value; }
        }
        /// <summary>
        /// Replica su giorno/ora
        /// </summary>
        public eCopyOrigin CopyOrigin
        {
            get { return copyOrigin; }
            set { copyOrigin = value; }
        }
        /// <summary>
        /// A separate auto-property from TableDescription; both start null.
        /// </summary>
        public String Description { get; set; }


    }
}

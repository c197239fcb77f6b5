using System.ComponentModel;

namespace TelneRel.Scheduler
{
    /// <summary>
    /// Schedule action.
    /// </summary>
    public enum ENUM_SCHEDULER_ACTION
    {
        /// <summary>
        /// No operation.
        /// </summary>
        NOP = -1,

        /// <summary>
        /// Start
        /// </summary>
        START = 0,

        /// <summary>
        /// Stop
        /// </summary>
        ALT = 1
    }

    /// <summary>
    /// Schedule type.
    /// </summary>
    public enum ENUM_SCHEDULE
    {
        /// <summary>
        /// Values run 0 to 5, with ONE_TIME first and then the repeating kinds from shortest
        /// interval to longest.
        /// </summary>
        [Description("Just one time")]
        ONE_TIME = 0,

        /// <summary>
        /// The Description strings are the display labels. The n in them is the interval count.
        /// </summary>
        [Description("Every n minutes")]
        EVERY_MINUTE = 1,

        [Description("Every n hours")]
        EVERY_HOUR = 2,

        [Description("Every n days")]
        EVERY_DAY = 3,

        [Description("Every n weeks")]
        EVERY_WEEK = 4,

        /// <summary>
        /// Months vary in length, so this cannot be a fixed number of minutes like the
        /// ENUM_DURATION units.
        /// </summary>
        [Description("Every n months")]
        EVERY_MONTH = 5
    }

    /// <summary>
    /// Duration unit.
    /// </summary>
    public enum ENUM_DURATION
    {
        /// <summary>
        /// minute/s
        /// </summary>
        [Description("minute/s")]
        MINUTE = 1,

        /// <summary>
        /// hour/s
        /// </summary>
        [Description("hour/s")]
        HOUR = 60,

        /// <summary>
        /// day/s
        /// </summary>
        [Description("day/s")]
        DAY = (60 * 24)
    }
}

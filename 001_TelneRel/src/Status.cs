using System;
using TelneRel.Logger;

namespace TelneRel
{
    /// <summary>
    /// A status report of a plugin or service: what happened, under which title, when, and how
    /// serious it is.
    /// </summary>
    public class Status
    {
        public Status(string message, string title, DateTime datetime, ENUM_LogType logType)
        {
            Message = message;
            Title = title;
            Datetime = datetime;
            LogType = logType;
        }

        public string Message { get; }
        public string Title { get; }
        public DateTime Datetime { get; }
        public ENUM_LogType LogType { get; }

        public override string ToString()
        {
            return Datetime.ToString("HH:mm:ss") + " " + Title + ": " + Message;
        }
    }
}

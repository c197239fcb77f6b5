/*
 * Value type holding one log entry's time, application, type and message, with helpers that format
 * the entry as a line and test its type against a bit mask.
 */
using System;

namespace TelneRel.Logger
{
    [Serializable]
    public struct STRUCT_Log 
    {
        private DateTime _Datetime;
        private string _Application;
        private ENUM_LogType _LogType;
        private string _Message;
        public DateTime Datetime
        {
            get { return _Datetime; }
            set { _Datetime = value; }
        }
        public string Application
        {
            get { return _Application; }
            set { _Application = value; }
        }
        public ENUM_LogType LogType
        {
            get { return _LogType; }
            set { _LogType = value; }
        }
        public string Message
        {
            get { return _Message; }
            set { _Message = value; }
        }
        public STRUCT_Log(DateTime dt, ENUM_LogType lt, string sApplication, string sMessage)
        {
            _Datetime = dt;
            _LogType = lt;
            _Message = sMessage;
            _Application = sApplication;
        }
        /// <summary>
        /// Application defaults to string.Empty, which LeWriter reads as having no application
        /// column.
        /// </summary>
        public STRUCT_Log(DateTime dt, ENUM_LogType lt, string sMessage) : this(dt, lt, string.Empty, sMessage) { }
        public STRUCT_Log(ENUM_LogType lt, string sMessage) : this(DateTime.Now, lt, sMessage) { }
        /// <summary>
        /// Always emits both tab separators, even when Application is empty.
        /// </summary>
        public string toLine()
        {
            return Datetime.ToString() + " - " + LogType.ToString() + "\t" + Application + "\t" + Message;
        }
        public bool IsNullOrEmpty()
        {
            return string.IsNullOrEmpty(_Message);
        }
        public bool CheckType(int eType)
        {

            // Example: a type of value 4 tested against mask 3 gives 4 & 3 = 0, so false; against
            // mask 6 it gives 4, so true. A NONE entry matches every mask.
            return ((((int)this.LogType) & eType) != 0) || (this.LogType == ENUM_LogType.NONE);
        }

    }
}

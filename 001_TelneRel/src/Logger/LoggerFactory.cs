/*
 * Holds one shared AbstractLogger: Instance creates a YearMonthLoggerLE on first use, and
 * GetLogger replaces the shared logger with a new one of the requested type.
 */
using System;

namespace TelneRel.Logger {
    public static class LoggerFactory {

        private static AbstractLogger _Instance = null;

        public static AbstractLogger Instance {
            get {
                if (_Instance == null) _Instance = new YearMonthLoggerLE();
                return _Instance;
            }
        }

        /// <summary>
        /// Unknown types fall back to YearMonthLoggerLE. Each call builds a new logger, so
        /// references taken earlier keep pointing at the previous one. ThreadName is set here but
        /// not on the Instance path.
        /// </summary>
        public static AbstractLogger GetLogger(System.Type typLogger) {
            if (typeof(SingleFileLoggerLE) == typLogger)
                _Instance = new SingleFileLoggerLE();
            else if (typeof(YearLoggerLE) == typLogger)
                _Instance = new YearLoggerLE();
            else if (typeof(YearMonthDayLoggerLE) == typLogger)
                _Instance = new YearMonthDayLoggerLE();
            else if (typeof(YearMonthLoggerLE) == typLogger)
                _Instance = new YearMonthLoggerLE();
            else
                _Instance = new YearMonthLoggerLE();
            _Instance.ThreadName = _Instance.GetType().Name;
            return _Instance;
        }

    }
}

using System.Collections.Generic;

namespace TelneRel.Logger
{
    /// <summary>
    /// LogWriter behaviors.
    /// </summary>
    public interface ILogWriter
    {
        /// <summary>
        /// WriteLog.
        /// </summary>
        /// <param name="logToWrite"></param>
        /// <param name="sFile"></param>
        /// <returns></returns>
        bool WriteLog(STRUCT_Log logToWrite, string sFile);

        /// <summary>
        /// WriteLog.
        /// </summary>
        /// <param name="logToWrite"></param>
        /// <param name="sFile"></param>
        /// <returns></returns>
        bool WriteLog(STRUCT_Log[] logToWrite, string sFile);
        /// <summary>
        /// Takes the same file path parameter as the WriteLog overloads, and returns STRUCT_Log
        /// values as a List rather than an array.
        /// </summary>
        List<STRUCT_Log> GetLogsList(string sFile);
    }
}

using System;
using System.Text;
using System.Collections.Generic;
using System.IO;
using TelneRel.Functions.Date;

namespace TelneRel.Logger
{
    /// <summary>
    /// Writes one message per line, as the date and time, the type description and the message
    /// parted by ';', to a CSV file; reading and batch writing throw NotSupportedException.
    /// </summary>
    internal class CSVWriter : ILogWriter
    {
        public bool WriteLog(STRUCT_Log logToWrite, string sFile)
        {
                try
                {
                    StringBuilder sb = new StringBuilder();
                    sb.Append(LibDate.DateToString(logToWrite.Datetime, true));
                    sb.Append(";");
                    sb.Append(EnumDescription.GetDescription(logToWrite.LogType));
                    sb.Append(";");
                    sb.Append(logToWrite.Message);
                    WriteCSV(sb.ToString(), sFile);
                    return true;
                }
                catch (Exception)
                {

                    return false;
                }
        }
        //Scrive un log nel Stream di scrittura
        private void WriteCSV(string sMessage, string sFile)
        {
            // The header row is written only when the file is first created, so existing files are
            // appended to without a second header.
            if (!File.Exists(sFile))
            {
                // Create a file to write to.
                using (StreamWriter sw = File.CreateText(sFile))
                {
                    sw.WriteLine("Date/Time;Type;Message");
                    sw.Close();
                }
            }
            using (StreamWriter sw = File.AppendText(sFile))
            {
                sw.WriteLine(sMessage);
                sw.Close();
            }


        }
        public List<STRUCT_Log> GetLogsList(string sFile)
        {
            throw new NotSupportedException();
        }
        public bool WriteLog(STRUCT_Log[] logToWrite, string sFile)
        {
            throw new NotSupportedException();
        }
    }
}

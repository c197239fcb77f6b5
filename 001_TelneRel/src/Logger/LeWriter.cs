using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using TelneRel.Functions.Date;
using TelneRel.Functions.File;


namespace TelneRel.Logger
{
    /// <summary>
    /// Text writer for log lines; it writes through LibFile.le and parses lines back by splitting
    /// on the '-' after the date and on the tabs.
    /// </summary>
    internal class LeWriter : ILogWriter
    {
        private const char csSplitterTypeChar = '-';
        private const char csSplitterReplaceChar = '_';
        private const string csSplitterChar = "\t";

        private STRUCT_Log GetStructFromLine(string sLine)
        {
            STRUCT_Log lgLine = new STRUCT_Log();
            // WriteLog writes "date - type<TAB>[application<TAB>]message": the first '-' ends the
            // date, and tabs split the rest, so a dash in the message stays in it.
            string[] sParts = sLine.Split(new char[] { csSplitterTypeChar }, 2);
            lgLine.Datetime = LibDate.StringToDate(sParts[0], true);
            sParts = sParts[1].TrimStart(' ').Split(new char[] { csSplitterChar[0] }, 3);
            // Two or three parts mean "type-message" or "type-application-message"; a line with no
            // tab is read as the message with type NONE.
            if (sParts.Length >= 2)
            {
                lgLine.LogType = (ENUM_LogType)EnumDescription.GetValue(typeof(ENUM_LogType), sParts[0]);
                if (sParts.Length == 3) lgLine.Application = sParts[1];
                lgLine.Message = sParts[sParts.Length - 1];
            }
            else
            {
                lgLine.LogType = ENUM_LogType.NONE;
                lgLine.Message = sParts[0];
            }
            return lgLine;
        }
        private STRUCT_Log changeSpace(STRUCT_Log slRow)
        {
            // Dashes in the message and application are swapped for '_' so that they do not split
            // a line when it is read back.
            slRow.Message = (slRow.Message).Replace(csSplitterTypeChar, csSplitterReplaceChar);
            slRow.Application = (slRow.Application).Replace(csSplitterTypeChar, csSplitterReplaceChar);
            return slRow;
        }
        private string GetLineFromStructLog(STRUCT_Log logToWrite)
        {
            StringBuilder sbSB = new StringBuilder();
            sbSB.Append(EnumDescription.GetDescription(logToWrite.LogType));
            sbSB.Append(csSplitterChar);
            // The application column is written only when it is not empty, so lines can have two
            // or three tab-separated fields.
            if (logToWrite.Application != string.Empty)
            {
                sbSB.Append(logToWrite.Application);
                sbSB.Append(csSplitterChar);
            }
            sbSB.Append(logToWrite.Message);
            return sbSB.ToString();
        }

        public bool WriteLog(STRUCT_Log[] logToWrite, string sFile)
        {
            try
            {
                List<string> sLinesList = new List<string>();
                foreach (STRUCT_Log log in logToWrite)
                {
                    string sLine = GetLineFromStructLog(log);
                    // Lines that come out empty are skipped, so the batch written can hold fewer
                    // lines than the records passed in.
                    if (!string.IsNullOrEmpty(sLine))
                    {
                        sLinesList.Add(sLine);
                    }
                }
                LibFile.le(sLinesList, sFile);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        public bool WriteLog(STRUCT_Log logToWrite, string sFile)
        {
            try
            {
                string sLine = GetLineFromStructLog(logToWrite);
                // The record's own time is passed with the line, so the write is keyed to when the
                // entry was made, not when it is written.
                if (!string.IsNullOrEmpty(sLine)) LibFile.le(sLine, false, sFile, logToWrite.Datetime, true);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
        public List<STRUCT_Log> GetLogsList(string sFile)
        {
            // Both a missing file and an empty file give null rather than an empty list, so
            // callers must check for null.
            if (!File.Exists(sFile)) return null;
            string[] lines = File.ReadAllLines(sFile);
            if (lines.Length == 0) return null;
            List<STRUCT_Log> logList = new List<STRUCT_Log>();
            foreach (string s in lines)
            {
                // A line with no '-' after its date throws and ends the whole read.
                STRUCT_Log log = GetStructFromLine(s);
                logList.Add(log);
            }
            return logList;
        }
    }

}

/*
 * Parses the first line of a version file into a setup file name, a version string and a
 * timestamp. FromFile fills these properties on the instance it is called on and reports the
 * outcome as an ENUM_CheckResult, storing an explanation in LastException when the content is
 * malformed.
 */
using System;
using System.IO;

namespace TelneRel.FTPVersionChecker
{
    public struct VersionInfo
    {
        public string     Version { get; set; }
        public DateTime   DateTime   { get; set; }
        public string     SetupFile  { get; set; }
        public Exception  LastException { get; set; }

        /// <summary>
        /// Expects exactly 13 characters, 8 digits, an underscore and 4 digits: year from positions
        /// 0–3, month 4–5, day 6–7, hour 9–10, minute 11–12, seconds 0. Other input, or
        /// out-of-range parts such as month 13, gives DateTime.MinValue.
        /// </summary>
        private DateTime GetDatetime(string sDateToConvert)
        {
            DateTime dtVersion = DateTime.MinValue;
            if (string.IsNullOrEmpty(sDateToConvert))
                return dtVersion;
            if (sDateToConvert.Length != 13)
                return dtVersion;

            try
            {
                dtVersion = new DateTime(
                        Convert.ToInt32(sDateToConvert.Substring(0, 4)),
                        Convert.ToInt32(sDateToConvert.Substring(4, 2)),
                        Convert.ToInt32(sDateToConvert.Substring(6, 2)),
                        Convert.ToInt32(sDateToConvert.Substring(9, 2)),
                        Convert.ToInt32(sDateToConvert.Substring(11, 2)),
                        0
                        );
            }
            catch
            {
                dtVersion = DateTime.MinValue;
            }
            return dtVersion;
        }

        public ENUM_CheckResult FromFile(string sFile)
        {
             // A missing file returns None, which the checkers treat like any result other than
             // Ok.
             if (!File.Exists(sFile))
                 return ENUM_CheckResult.None;

             string[] content = File.ReadAllLines(sFile);
             if (content.Length == 0)
             {
                 LastException = new Exception("Incorrect file content");
                 return ENUM_CheckResult.Failed;
             }
             DateTime dtRemote = DateTime.MinValue;
             // Only the first line is read; it must split on '>' into at least three fields: setup
             // name, version, date. Surrounding spaces are trimmed from each.
             string[] vRemote = content[0].Split(new char[] { '>' });
             if (vRemote.Length <= 2)
             {
                 LastException = new Exception("Incorrect file content");
                 return ENUM_CheckResult.Failed;
             }

             SetupFile = vRemote[0].Trim();
             Version = vRemote[1].Trim();
             string sDate = vRemote[2].Trim();

             // The version must start with four groups of one to three digits; the date must be
             // exactly eight digits, an underscore and four digits.
             if (!System.Text.RegularExpressions.Regex.IsMatch(Version, "^[0-9]{1,3}.[0-9]{1,3}.[0-9]{1,3}.[0-9]{1,3}"))
             {
                 LastException = new Exception("Remote version not formatted correctly.");
                 return ENUM_CheckResult.Failed;
             }
             if (!System.Text.RegularExpressions.Regex.IsMatch(sDate, "^\\d{8}_\\d{4}$"))
             {
                 LastException = new Exception("Remote datetime not formatted correctly.");
                 return ENUM_CheckResult.Failed;
             }

             this.DateTime = GetDatetime(sDate);
             return ENUM_CheckResult.Ok;
        }



    }
}

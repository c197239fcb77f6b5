using System;
using System.Collections.Generic;
using System.IO;
using TelneRel.Functions.Date;

namespace TelneRel.Functions.File
{
    /// <summary>
    /// File and folder helpers, and the plain-text log file writer ("le").
    /// </summary>
    public static class LibFile
    {
        private static readonly object _lock = new object();

        /// <summary>The path with a directory separator at its end.</summary>
        public static string AddSlash(string sPath)
        {
            if (string.IsNullOrEmpty(sPath)) return sPath;
            char last = sPath[sPath.Length - 1];
            if (last == Path.DirectorySeparatorChar || last == Path.AltDirectorySeparatorChar) return sPath;
            return sPath + Path.DirectorySeparatorChar;
        }

        /// <summary>The program data folder of the company's programs, created when missing.</summary>
        public static string GetAxelApplicationDataFolder()
        {
            string folder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Axel");
            System.IO.Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>The data folder of one program, below the company's folder, created when missing.</summary>
        public static string GetApplicationPath(string sApplication)
        {
            string folder = Path.Combine(GetAxelApplicationDataFolder(), sApplication);
            System.IO.Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>The file's full path without its extension, e.g. "c:\logs\app" for "c:\logs\app.log".</summary>
        public static string GetFileRoot(string sFile)
        {
            if (string.IsNullOrEmpty(sFile)) return sFile;
            return Path.Combine(Path.GetDirectoryName(sFile) ?? string.Empty, Path.GetFileNameWithoutExtension(sFile));
        }

        /// <summary>Appends the lines to the file, as they are.</summary>
        public static void le(List<string> lines, string sFile)
        {
            lock (_lock)
                System.IO.File.AppendAllLines(sFile, lines);
        }

        /// <summary>
        /// Writes one line to the file: appended, or replacing the file when bOverwrite is set;
        /// with bWithDate the line starts with the date and time dt, as "dd/MM/yyyy HH:mm:ss - line".
        /// </summary>
        public static void le(string sLine, bool bOverwrite, string sFile, DateTime dt, bool bWithDate)
        {
            string text = (bWithDate ? LibDate.DateToString(dt, true) + " - " : string.Empty) + sLine + Environment.NewLine;
            lock (_lock)
            {
                if (bOverwrite) System.IO.File.WriteAllText(sFile, text);
                else System.IO.File.AppendAllText(sFile, text);
            }
        }
    }
}

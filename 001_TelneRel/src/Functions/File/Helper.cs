using System;
using System.IO;

namespace TelneRel.Functions.File
{
    /// <summary>
    /// Path classification. A memory path names an image held in memory, not on disk:
    /// "mem://prefix/name".
    /// </summary>
    public static class Helper
    {
        private const string MemoryScheme = "mem://";

        public static bool IsAbsoluteUrl(string sPath)
        {
            Uri uri;
            return Uri.TryCreate(sPath, UriKind.Absolute, out uri) && !uri.IsFile && !IsMemoryPath(sPath);
        }

        public static bool IsMemoryPath(string sPath)
        {
            return !string.IsNullOrEmpty(sPath) && sPath.StartsWith(MemoryScheme, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>Splits "mem://prefix/name" into its prefix and name; false when it is no memory path or has no name.</summary>
        public static bool SplitMemoryPath(string sPath, out string prefix, out string name)
        {
            prefix = string.Empty;
            name = string.Empty;
            if (!IsMemoryPath(sPath)) return false;
            string rest = sPath.Substring(MemoryScheme.Length);
            int slash = rest.IndexOf('/');
            if (slash < 0) name = rest;
            else
            {
                prefix = rest.Substring(0, slash);
                name = rest.Substring(slash + 1);
            }
            return name.Length > 0;
        }

        /// <summary>True when the file name holds characters a file name may not; fixedName has them replaced by '_'.</summary>
        public static bool FileContainsInvalidChars(string sFileName, out string fixedName)
        {
            fixedName = sFileName ?? string.Empty;
            char[] invalid = Path.GetInvalidFileNameChars();
            bool found = false;
            foreach (char c in invalid)
            {
                if (fixedName.IndexOf(c) < 0) continue;
                found = true;
                fixedName = fixedName.Replace(c, '_');
            }
            return found;
        }
    }
}

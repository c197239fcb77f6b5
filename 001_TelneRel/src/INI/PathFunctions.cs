using System.IO;

namespace TelneRel.INI
{
    /// <summary>
    /// Path helpers for the paths that configuration files hold, which may be Windows paths.
    /// </summary>
    public static class PathFunctions
    {
        /// <summary>The path with a separator at its end: a backslash when the path uses backslashes.</summary>
        public static string AddSeparator(string path)
        {
            if (string.IsNullOrEmpty(path) || path.EndsWith("\\") || path.EndsWith("/")) return path;
            return path + (path.IndexOf('\\') >= 0 ? '\\' : Path.DirectorySeparatorChar);
        }

        /// <summary>The extension with its dot, e.g. ".mp3"; an empty string when there is none or the name is no valid path.</summary>
        public static string GetExtensionSafe(string fileName)
        {
            try
            {
                return Path.GetExtension(fileName) ?? string.Empty;
            }
            catch (System.ArgumentException)
            {
                return string.Empty;
            }
        }
    }
}

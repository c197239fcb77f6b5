using System;
using System.IO;
using System.Linq;

namespace DJProLibrary
{
    public class DirectoryFunctions
    {
        /// <summary>
        /// Creates all necessary directories
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static DirectoryInfo CreateDirectorySafe(string path)
        {
            if (string.IsNullOrEmpty(path)) return null;
            try
            {
                return System.IO.Directory.CreateDirectory(path);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Gets the most recently modified folder in the given path
        /// </summary>
        /// <param name="path">Path of directory where to start looking</param>
        /// <returns></returns>
        public static DirectoryInfo GetLastModifiedFolder(string path)
        {
            return GetLastModifiedFolder(path, false);
        }
        /// <summary>
        /// Gets the most recently modified folder in the given path
        /// </summary>
        /// <param name="path">Path of directory where to start looking</param>
        /// <param name="recursive">If set to true search into the subdirectories too</param>
        /// <returns></returns>
        public static DirectoryInfo GetLastModifiedFolder(string path, bool recursive)
        {
            DirectoryInfo directoryFound;
            try
            {
                // First() throws when there are no subfolders, and the catch then returns null.
                if (!recursive)
                    directoryFound = new DirectoryInfo(path)
                        .GetDirectories()
                        .OrderByDescending(d => d.LastWriteTimeUtc)
                        .First();
                else
                    directoryFound = new DirectoryInfo(path)
                        .GetDirectories("*", System.IO.SearchOption.AllDirectories)
                        .OrderByDescending(d => d.LastWriteTimeUtc).First();
            }
            catch (Exception)
            {
                directoryFound = null;
            }
            return directoryFound;
        }
        /// <summary>
        /// Check if path is a directory
        /// </summary>
        /// <param name="path">test file o directory</param>
        /// <returns></returns>
        public static bool IsDirectory(string path)
        {
            try
            {
                // get the file attributes for file or directory
                FileAttributes attributes = File.GetAttributes(path);

                bool result = false;
                //detect whether its a directory or file
                if ((attributes & FileAttributes.Directory) == FileAttributes.Directory)
                {
                    result = true;
                }
                return result;
            }
            catch (Exception)
            {
                // A missing or unreadable path is reported as not a directory.
                return false;
            }
        }
        public static FileInfo[] GetFilesByExtensions(string path, string searchPattern, System.IO.SearchOption searchOption)
        {
            // Expects a comma-separated list with dots, such as ".mp3, .wav", because matching
            // uses FileInfo.Extension, which includes the dot. A null pattern throws before the
            // try block.
            string[] extensions = searchPattern.Split(',');
            for (int i = 0; i < extensions.Length; i++)
            {
                extensions[i] = extensions[i].Trim().ToLower();
            }
            try
            {
                DirectoryInfo d = new DirectoryInfo(path);
                var r = d.GetFiles("*.*", searchOption).Where(f => extensions.Contains(f.Extension.ToLower())).ToArray();
                return r;
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Gets the final folder of a path
        /// </summary>
        /// <param name="path">path is the path to the folder</param>
        /// <returns></returns>
        public static string GetLastFolder(string path)
        {
            if (string.IsNullOrEmpty(path)) return "";
            DirectoryInfo di = new DirectoryInfo(path);
            return di.Name;
        }
        /// <summary>
        /// Removes the actual folder of a path
        /// </summary>
        /// <param name="path">path is the path to the folder</param>
        /// <returns></returns>
        public static string RemoveLastFolder(string path)
        {
            if (string.IsNullOrEmpty(path)) return "";
            // The path is given one separator at its end, so "C:\A\B" and "C:\A\B\" both return "C:\A".
            string dirName = Path.GetDirectoryName(path.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar);
            string prevDirectory = Path.GetDirectoryName(dirName);
            return prevDirectory;
        }
        /// <summary>
        /// Removes the actual folder of a path
        /// </summary>
        /// <param name="path">path is the path to the folder</param>
        /// <returns></returns>
        public static string GetParentFolder(string path)
        {
            return RemoveLastFolder(path);
        }
    }
}

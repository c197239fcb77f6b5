/*
 * Copies a directory tree recursively, overwriting existing files, and finds files that match
 * several patterns split by a separator, sorted if asked. The string overload of CopyDirectory
 * checks its inputs and passes them to the DirectoryInfo overload. That overload creates the
 * target, copies the top-level files, then recurses into each sub-folder. Errors go to debug
 * output instead of being thrown, and file lookup returns null on any failure.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;

namespace TelneRel.Functions.Directory
{
    public class Helper
    {
        public static void CopyDirectory(string sourceDirectory, string targetDirectory)
        {
            // A null or empty path makes the call do nothing.
            if (string.IsNullOrEmpty(sourceDirectory) || string.IsNullOrEmpty(targetDirectory)) return;
            DirectoryInfo source = new DirectoryInfo(sourceDirectory);
            DirectoryInfo target = new DirectoryInfo(targetDirectory);

            CopyDirectory(source, target);
        }

        public static void CopyDirectory(DirectoryInfo source, DirectoryInfo target)
        {
            #region Trying to create target folder

            try
            {
                if (!System.IO.Directory.Exists(source.FullName))
                {
                    // If the source does not exist, the copy ends quietly and nothing is created
                    // at the target.
                    return;
                }

                if (!System.IO.Directory.Exists(target.FullName))
                {
                    System.IO.Directory.CreateDirectory(target.FullName);
                }
            }
            catch (Exception exc)
            {
                // A failed folder creation is only logged, so the file copy below still runs.
                Debug.WriteLine("Error creating folder " + target.FullName + ". Error=" + exc.Message);
            }

            #endregion

            string file = "";

            #region Trying to copy files to target folder

            try
            {
                // If one file fails, the rest of this folder's files are skipped, but the
                // sub-folder pass still runs.
                foreach (FileInfo fi in source.GetFiles())
                {
                    file = Path.Combine(target.FullName, fi.Name);
                    fi.CopyTo(file, true);
                }
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Error copying file " + file + ". Error=" + exc.Message);
            }

            #endregion

            string subFolder = "";

            #region Trying to copy sub-folders

            try
            {
                foreach (DirectoryInfo diSourceSubDir in source.GetDirectories())
                {
                    // CreateSubdirectory also succeeds when the folder already exists, so copying
                    // into an existing tree merges into it.
                    DirectoryInfo nextTargetSubDir =
                        target.CreateSubdirectory(diSourceSubDir.Name);

                    subFolder = diSourceSubDir.Name;
                    // Each nested call catches its own errors, so only failures from
                    // GetDirectories or CreateSubdirectory reach the catch below.
                    CopyDirectory(diSourceSubDir, nextTargetSubDir);
                }
            }
            catch (Exception exc)
            {
                Debug.WriteLine("Error copying sub-folder " + subFolder + ". Error=" + exc.Message);
            }

            #endregion
        }

        /* If fails, NULL will be returned */
        public static string[] GetFiles(string sourceFolder, string searchPattern, SearchOption searchOption, char extSeparator) {
            string[] files = null;
            try {
                // For example, "*.mp4; *.avi" with separator ';' gives two trimmed patterns whose
                // results are joined, so a file matching both appears twice.
                files = searchPattern.Split(extSeparator).SelectMany(filter => System.IO.Directory.GetFiles(sourceFolder, filter.Trim(), searchOption)).ToArray<string>();
            } catch {
                // Any failure, such as a missing folder, throws away partial results.
                files = null;
            }
            return files;
        }

        public static string[] GetFiles(string path, string videoExtensions, SearchOption searchOption, char extSeparator, bool sorted) {
            string[] files = GetFiles(path, videoExtensions, searchOption, extSeparator);
            if (files == null || files.Length == 0) return files;
            // Sorting happens in place on full path strings, so the order follows the folder as
            // well as the file name.
            if (sorted) Array.Sort(files);
            return files;
        }

    }
}

using System;
using System.Collections.Generic;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;

namespace DJProLibrary
{
    public static class FileFunctions
    {
        /// <summary>
        /// Deletes any existing file first, then writes the whole buffer. Failures are only written
        /// to the console, so the path is returned even when nothing was written.
        /// </summary>
        public static string ByteArrayToFile(byte[] buffer, string destFile)
        {
            try
            {
                System.IO.File.Delete(destFile);
                using (System.IO.FileStream Stream = new System.IO.FileStream(destFile, System.IO.FileMode.Create))
                {
                    using (System.IO.BinaryWriter Writer = new System.IO.BinaryWriter(Stream))
                    {
                        Writer.Write(buffer);
                        Writer.Close();
                    }
                }
            }
            catch (Exception exc)
            {
                Console.WriteLine(exc);
            }
            return destFile;
        }

        /// <summary>
        /// Replace first occurrence in file
        /// </summary>
        /// <param name="filePath">Path to the file</param>
        /// <param name="searchText">Text to search</param>
        /// <param name="replaceText">Text to replace</param>
        public static void ReplaceInFile(string filePath, string searchText, string replaceText)
        {
            // Paths containing "djpro.msg" are never changed. The check uses > 0, so a path that
            // starts with that text at index 0 is not skipped.
            if (filePath.ToLower().IndexOf("djpro.msg") > 0) return;
            StreamReader oReader = null;
            StreamWriter oWriter = null;
            System.Text.Encoding enc = null;
            string FileContent = "";

            try
            {
                // get current encoding. set previous encoding
                oReader = TelneRel.Encodings.EncodingTools.OpenTextFile(filePath);
                // The reader's encoding is kept so the rewrite below saves the file in the same
                // encoding.
                enc = oReader.CurrentEncoding;
                FileContent = oReader.ReadToEnd();
                // The reader has to be closed before the StreamWriter below can open the same file
                // for writing.
                oReader.Close();// Need to dispose reader to read the file
            }
            catch (System.IO.IOException ioe)
            {
                Console.WriteLine(ioe);
            }
            catch (Exception exc)
            {
                Console.WriteLine(exc);
            }
            finally
            {
                oReader = null;
            }

            // The search text is escaped so it is matched literally and case-insensitively.
            // Regex.Replace replaces every match, not only the first. If the read failed, the
            // content is empty and the file is then rewritten as empty.
            FileContent = Regex.Replace(FileContent, Regex.Escape(searchText), replaceText, RegexOptions.IgnoreCase);
            try
            {
                //write the new content to the file with the same old encoding
                oWriter = new StreamWriter(filePath, false, enc);
                oWriter.Write(FileContent);
                oWriter.Close();
            }
            catch (System.IO.IOException)
            {
            }
            catch (Exception)
            {
            }
            finally
            {
                oWriter = null;
            }
            FileContent = null;
        }

        /// <summary>
        /// Searches recursively through all subfolders. Returns null rather than an empty array
        /// when the path is empty, the search fails or nothing is found.
        /// </summary>
        public static string[] GetFilesMultipleExtensions(string searchPattern, string path)
        {
            if (string.IsNullOrEmpty(path)) return null;
            DirectoryInfo dir = null;
            FileInfo[] foundFiles = null;
            string[] returnValue = null;
            try
            {
                dir = new DirectoryInfo(path);
                foundFiles = GetFilesMultipleExtensions(dir, searchPattern, SearchOption.AllDirectories);
            }
            catch(Exception)
            { 
            }
            if (foundFiles != null && foundFiles.Length>0)
            {
                returnValue = new string[foundFiles.Length];
                for (int i = 0; i < foundFiles.Length; i++)
                {
                    FileSystemInfo file = foundFiles[i];
                    returnValue[i] = file.FullName;
                }
            }

            path = null;
            foundFiles = null;
            dir = null;
            return returnValue;
        }
        /// <summary>
        /// Gets the List of file from a directory according to filter. 
        /// </summary>
        /// <param name="di"></param>
        /// <param name="searchPattern">Separate multiple extensions with "|" e.g. ".bmp|.gif|.png|.jpg|.tif"</param>
        /// <returns></returns>
        public static FileInfo[] GetFilesMultipleExtensions(DirectoryInfo di, String searchPattern, SearchOption folderPathSearchOption)
        {
            FileInfo[] foundFiles = null;
            if (String.IsNullOrEmpty(searchPattern)) return foundFiles;
            if (di == null || !di.Exists) return foundFiles;
            // Empty pieces are dropped. For example ".mp3||.wav" gives two filters. Each piece
            // goes to GetFiles as a wildcard pattern, with a leading "*" added when it has no wildcard.
            String[] extensions = searchPattern.Split(new Char[] { '|' }, StringSplitOptions.RemoveEmptyEntries);
            if (extensions == null) return foundFiles;
            List<FileInfo> list = new List<FileInfo>();
            // Results from each filter are appended in order, so a file matched by two filters
            // appears twice.
            foreach (String filter in extensions)
            {
                if (string.IsNullOrEmpty(filter))
                {
                    continue;
                }
                // A failing filter is logged and skipped; the other filters still run.
                try
                {
                    FileInfo[] files = di.GetFiles(filter.Contains("*") || filter.Contains("?") ? filter : "*" + filter, folderPathSearchOption);
                    if (files == null || files.Length == 0)
                    {
                        continue;
                    }
                    list.AddRange(files);
                    files = null;
                }
                catch (Exception exc)
                {
                    Console.WriteLine(exc);
                }
            }
            extensions = null;
            foundFiles = list.ToArray();
            list = null;
            return foundFiles;
        }
        /// <summary>
        /// Restituisce null se la directory non contiene file
        /// </summary>
        /// <param name="directory"></param>
        /// <returns></returns>
        public static FileInfo GetLastModifiedFile(DirectoryInfo directory)
        {
            return GetLastModifiedFile(directory, false);
        }
        /// <summary>
        /// Restituisce null se la directory non contiene file
        /// </summary>
        /// <param name="directory"></param>
        /// <param name="recursive">set true to find also in subdirectories</param>
        /// <returns></returns>
        public static FileInfo GetLastModifiedFile(DirectoryInfo directory, bool recursive)
        {
            FileInfo fi;
            try
            {
                if (!recursive)
                {
                    // First() throws on an empty folder, and the catch turns that into null.
                    fi = directory.GetFiles()
                        .OrderByDescending(f => f.LastWriteTime)
                        .First();
                }
                else
                {
                    // Subfolder results can be null, so they are ordered as DateTime.MinValue. If
                    // every result is null, null is returned.
                    fi = directory.GetFiles()
                        .Union(directory.GetDirectories().Select(d => GetLastModifiedFile(d, recursive)))
                        .OrderByDescending(f => (f == null ? DateTime.MinValue : f.LastWriteTime))
                        .FirstOrDefault();
                }
            }
            catch (Exception)
            {
                fi = null;
            }
            return fi;
        }
        /// <summary>
        /// If the lastWriteTime of the file is different from fileNameDate, then the file is changed and fileNameDate updated
        /// </summary>
        /// <returns></returns>
        public static bool IsFileChanged(string fileName, ref DateTime fileNameDate)
        {

            try
            {
                // A missing file counts as unchanged and leaves fileNameDate as it is.
                if (File.Exists(fileName))
                {
                    var writeTime = File.GetLastWriteTime(fileName);
                    // Any difference counts as a change, including a write time older than the
                    // stored one. On the first call with DateTime.MinValue an existing file
                    // reports true.
                    if (fileNameDate != writeTime)
                    {
                        fileNameDate = writeTime;
                        return true;
                    }
                }
            }
            catch (Exception)
            {
            }
            return false;

        }

        public static System.Text.Encoding GetEncoding(string filename)
        {
            // Read the BOM
            var bom = new byte[4];
            // FileShare.ReadWrite lets the first bytes be read while another process has the file
            // open.
            using (var file = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
            {
                file.Read(bom, 0, 4);
            }
            return GetEncoding(bom);
        }
        public static System.Text.Encoding GetEncoding(System.IO.StreamReader stream)
        {
            // Read the BOM
            var bom = new byte[4];
            using (var memstream = new System.IO.MemoryStream())
            {
                // The second argument of CopyTo is the buffer size, not a byte limit, so the whole
                // stream is copied. Only the first four bytes are inspected.
                stream.BaseStream.CopyTo(memstream, 4);
                bom = memstream.ToArray();
                if (bom.Length < 4) Array.Resize(ref bom, 4);
            }
            // Rewinds the stream so the caller can still read it from the start after detection.
            stream.BaseStream.Seek(0, SeekOrigin.Begin); // necessario
            return GetEncoding(bom);
        }
        /// <summary>
        /// Expects at least four bytes. The UTF-32LE test must come before the UTF-16LE test
        /// because both start with FF FE. Input with no recognised mark falls back to ASCII.
        /// </summary>
        public static System.Text.Encoding GetEncoding(byte[] bom)
        {
            // ANSI:No BOM, Unicode: FF FE, Unicode big endian: FE FF, UTF8: EF BB BF, No BOM (UTF8?) :3C 3F 78 6D or 2B 2F 76
            if (bom[0] == 0x2b && bom[1] == 0x2f && bom[2] == 0x76) return System.Text.Encoding.UTF7;
            if (bom[0] == 0xef && bom[1] == 0xbb && bom[2] == 0xbf) return System.Text.Encoding.UTF8;
            if (bom[0] == 0xff && bom[1] == 0xfe && bom[2] == 0 && bom[3] == 0) return System.Text.Encoding.UTF32; //UTF-32LE
            if (bom[0] == 0xff && bom[1] == 0xfe) return System.Text.Encoding.Unicode; //UTF-16LE
            if (bom[0] == 0xfe && bom[1] == 0xff) return System.Text.Encoding.BigEndianUnicode; //UTF-16BE
            if (bom[0] == 0 && bom[1] == 0 && bom[2] == 0xfe && bom[3] == 0xff) return new UTF32Encoding(true, true); //UTF-32BE
            return System.Text.Encoding.ASCII;
        }
        /// <summary>
        /// Gets the first folder of the input path
        /// </summary>
        /// <param name="path">E.g. "D:\DJPro7\MUSIC\"</param>
        /// <returns>Returns e.g. "DJPro7"</returns>
        public static string GetFirstFolder(string path)
        {
            string root = Path.GetPathRoot(path);
            // For "D:\DJPro7\MUSIC\" the root is "D:\", the rest is "DJPro7\MUSIC\", and the first
            // part is "DJPro7".
            string rest = path.Substring(root.Length);
            string firstFolder = rest.Split(Path.DirectorySeparatorChar).First();

            return firstFolder;
        }

        // Metodo per gestione safe di File.GetLastWriteTime
        public static DateTime GetLastWriteTimeSafe(string fileName)
        {
            try
            {
                return File.GetLastWriteTime(fileName);
            }
            catch (Exception e)
            {
                Console.WriteLine($"GetLastWriteTimeSafe error: {e.Message}");
            }
            // DateTime.MinValue is the value returned when the lookup throws.
            return DateTime.MinValue;
        }
        public static bool IsValidFilename(string testName)
        {
            // Only invalid path characters are checked, not the wider set of invalid file-name
            // characters.
            Regex containsABadCharacter = new System.Text.RegularExpressions.Regex(
                "[" + Regex.Escape(new string(Path.GetInvalidPathChars())) + "]");
            if (containsABadCharacter.IsMatch(testName))
            {
                return false;
            }
            return true;
        }

    }
}

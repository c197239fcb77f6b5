// Stands in for NTFS alternate data streams, which Linux file systems do not have: stream S of
// file F is kept as the ordinary file "F:S" beside F (a valid file name here).
using System.IO;

namespace TelneRel.DOS
{
    /// <summary>The alternate data streams of files.</summary>
    public static class FileSystem
    {
        public static AlternateDataStreamInfo GetAlternateDataStream(FileInfo file, string streamName)
        {
            return new AlternateDataStreamInfo(file.FullName + ":" + streamName);
        }

        public static bool AlternateDataStreamExists(FileInfo file, string streamName)
        {
            return File.Exists(file.FullName + ":" + streamName);
        }
    }

    /// <summary>One stream of a file.</summary>
    public class AlternateDataStreamInfo
    {
        private readonly string path;

        internal AlternateDataStreamInfo(string path) { this.path = path; }

        public FileStream OpenRead() { return File.OpenRead(path); }

        /// <summary>Opens the stream for writing from its start, replacing what it held.</summary>
        public FileStream OpenWrite() { return File.Create(path); }

        public StreamReader OpenText() { return File.OpenText(path); }
    }
}

using System;
using System.IO;

namespace TelneRel
{
    /// <summary>
    /// Temporary files of the program, kept in a folder of their own under the system's temporary
    /// folder.
    /// </summary>
    public class TempManagerSingleton
    {
        private static readonly TempManagerSingleton _instance = new TempManagerSingleton();

        public static TempManagerSingleton Instance { get { return _instance; } }

        private readonly string _folder = Path.Combine(Path.GetTempPath(), "TelneRel");

        private TempManagerSingleton() { }

        /// <summary>A new, unused file path in the temporary folder.</summary>
        public string GetTempFileName()
        {
            return GetTempFileName(Guid.NewGuid().ToString("N") + ".tmp");
        }

        /// <summary>The path of a file of that name in the temporary folder.</summary>
        public string GetTempFileName(string fileName)
        {
            Directory.CreateDirectory(_folder);
            return Path.Combine(_folder, fileName);
        }
    }
}

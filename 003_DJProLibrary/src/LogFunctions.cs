using System.Diagnostics;
using TelneRel.Logger;

namespace DJProLibrary
{
    public static class LogFunctions
    {
        /// <summary>Writes the text to the debug output and to the shared log.</summary>
        public static void LogToOutputAndFile(string text, ENUM_LogType type)
        {
            Debug.WriteLine(text);
            LoggerFactory.Instance.AddLog(type, text);
        }
    }
}

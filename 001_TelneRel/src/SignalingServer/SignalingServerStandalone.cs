/*
 * Starts and stops an external signaling server by running start.bat or stop.bat from a Signaling
 * Server folder under the common program files directory. When that folder is absent, it uses the
 * x86 common program files folder instead. Before starting, it treats a node process whose command
 * line, queried through WMI, equals "node server.js" token by token as a server already running.
 * Failures are written to the console and logged, and each method reports its outcome as a bool.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Management;
using TelneRel.Logger;

namespace TelneRel.SignalingServer
{
    public class SignalingServerStandalone
    {
        /// <summary>
        /// Start SignalingServer Lauching BAT Script if not already starte
        /// </summary>
        /// <returns>true if server starte</returns>
        public static bool StartServer()
        {
            return StartServer(null);
        }

        /// <summary>
        /// StartServer() passes null here, and this overload passes false for noWindow, so every
        /// start goes through the full overload.
        /// </summary>
        public static bool StartServer(String streamingUrl)
        {
            return StartServer(streamingUrl, false);
        }

        /// <summary>
        /// A non-empty streamingUrl returns false before any other step. Otherwise the result is
        /// true when a matching node process already exists or the script process launched; the
        /// script itself is not waited on.
        /// </summary>
        public static bool StartServer(string streamingUrl, bool noWindow)
        {
            if (!string.IsNullOrEmpty(streamingUrl))
            {
                return false;
            }

            // check for node already running
            if (CheckCommandLine(Process.GetProcessesByName("node"), "node server.js"))
                return true;

            Console.WriteLine("Start Server");
            bool serverStarted = true;

            // Only whether the folder exists decides the path. If neither exists, the x86 path is
            // kept and the script check below reports the failure.
            string startingPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Taltavio Technology\\Utility\\Signaling Server");
            if (!Directory.Exists(startingPath))
                startingPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFilesX86), "Taltavio Technology\\Utility\\Signaling Server");

            string scriptPath = Path.Combine(startingPath, "start.bat");
            if (!File.Exists(scriptPath))
            {
                Console.WriteLine("Signaling Server startup missing: " + scriptPath);
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Signaling Server startup missing: " + scriptPath);
                return false;
            }

            // START IT
            try
            {
                var sp = new Process { StartInfo = new ProcessStartInfo(scriptPath) };
                sp.StartInfo.WorkingDirectory = startingPath;
                sp.StartInfo.CreateNoWindow = noWindow;
                // With UseShellExecute false, the batch file starts as a direct process, so
                // WorkingDirectory and CreateNoWindow apply.
                sp.StartInfo.UseShellExecute = false;
                sp.Start();
            }
            catch (Exception spEx)
            {
                Console.WriteLine("Cannot start Signaling Server server: " + spEx.Message);
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Cannot start Signaling Server server: " + spEx.Message);
                serverStarted = false;
            }

            return serverStarted;
        }

        /// <summary>
        /// Stop SignalingServer Lauching BAT Script if running
        /// </summary>
        /// <returns>true if server stopped</returns>
        public static bool StopServer()
        {
            // Does not check whether a server is running; stop.bat is launched whenever it exists,
            // and true means it launched.
            string startingPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Taltavio Technology\\Utility\\Signaling Server");
            if (!Directory.Exists(startingPath))
                startingPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFilesX86), "Taltavio Technology\\Utility\\Signaling Server");

            string scriptPath = Path.Combine(startingPath, "stop.bat");
            if (!File.Exists(scriptPath))
            {
                Console.WriteLine("Signaling Server shutdown missing: " + scriptPath);
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Signaling Server shutdown missing: " + scriptPath);
                return false;
            }

            bool retVal = true;
            try
            {
                var sp = new Process { StartInfo = new ProcessStartInfo(scriptPath) };
                sp.StartInfo.WorkingDirectory = startingPath;
                sp.StartInfo.UseShellExecute = false;
                sp.Start();
            }
            catch (Exception spEx)
            {
                Console.WriteLine("Cannot dispose Signaling Server server: " + spEx.Message);
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Cannot dispose Signaling Server server: " + spEx.Message);
                retVal = false;
            }
            return retVal;
        }

        /// <summary>
        /// Both command lines are split on spaces with empty entries dropped, then must have the
        /// same token count and equal tokens in order. Case counts, since string.Compare is used
        /// without ignoreCase. Example: "node  server.js" with a double space matches, but "node
        /// server.js --port 80" (3 tokens) and "Node server.js" do not.
        /// </summary>
        private static bool CheckCommandLine(Process[] processes, string commandLineToCompare)
        {
            if (processes == null || processes.Length == 0)
                return false;

            var compareToArgs = commandLineToCompare?.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (compareToArgs == null)
                return false;

            foreach (var process in processes)
            {
                if (process == null)
                {
                    continue;
                }

                var processCommandLine = string.Empty;
                // Processes whose command line cannot be obtained are skipped rather than ending
                // the search.
                if (!GetCommandLine(process, out processCommandLine))
                {
                    continue;
                }

                var processArgs = processCommandLine?.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                if (processArgs == null)
                {
                    continue;
                }

                if (compareToArgs.Length != processArgs.Length)
                {
                    continue;
                }

                var same = true;
                for (var i = 0; i < compareToArgs.Length; i++)
                    same &= string.Compare(compareToArgs[i], processArgs[i]) == 0;

                if (!same)
                {
                    continue;
                }

                return true;
            }
            return false;
        }

        /// <summary>
        /// Queries Win32_Process for the process id. SingleOrDefault gives null once the process
        /// has exited, and a missing CommandLine value also gives null. Returns false only for a
        /// null process. An exception still returns true with an empty line, which splits to zero
        /// tokens and never matches.
        /// </summary>
        private static bool GetCommandLine(Process process, out string commandLine)
        {
            commandLine = string.Empty;
            var queried = false;
            if (process == null)
                return queried;
            try
            {
                using (var searcher = new ManagementObjectSearcher("SELECT CommandLine FROM Win32_Process WHERE ProcessId = " + process.Id))
                using (var retObjectCollection = searcher.Get())
                {
                    commandLine = retObjectCollection.Cast<ManagementBaseObject>().SingleOrDefault()?["CommandLine"]?.ToString();
                    queried = true;
                }
            }
            catch { queried = true; }

            return queried;
        }
    }
}

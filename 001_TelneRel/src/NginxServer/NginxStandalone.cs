/*
 * Starts and stops a local nginx server from a fixed folder under the common program files. Both
 * methods look in the standard folder first and fall back to the x86 one when it is missing. They
 * launch a program there without a window, and report failure by writing to the console and the
 * logger and returning false. Each returns as soon as the process is launched, without waiting for
 * the server to come up or shut down.
 */
using System;
using System.Diagnostics;
using System.IO;

namespace TelneRel.NginxServer
{
    public class NginxStandalone
    {
        //
        // Avvia il server nginx
        //
        public static bool StartServer()
        {
            return StartServer(null);
        }
        /// <summary>
        /// A non-empty streamingUrl returns false without starting anything; only null or empty
        /// continues.
        /// </summary>
        public static bool StartServer(string streamingUrl)
        {
            if (!string.IsNullOrEmpty(streamingUrl))
            {
                return false;
            }
            //
            // Check if nginx is active
            //
            Process[] _proc = Process.GetProcessesByName("nginx");
            // Any running process named nginx counts as the server already running, and true is
            // returned without a new launch.
            if (_proc != null && _proc.Length > 0)
                return true;

            Console.WriteLine("StartNginxServer() Start Server");

            bool result = true;
            // Falls back to the x86 common program files only when the first folder is absent, and
            // does not check that the second one exists.
            string nginxFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles),"Taltavio Technology\\Utility\\nginx");
            if (!Directory.Exists(nginxFolder))
                nginxFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFilesX86), "Taltavio Technology\\Utility\\nginx");

            string startFile = Path.Combine(nginxFolder, "nginx.exe");
            if (!File.Exists(startFile))
            {
                Console.WriteLine("NGINX startup missing: " + startFile);
                Logger.LoggerFactory.Instance.AddLog(Logger.ENUM_LogType.ERROR, "NGINX startup missing: " + startFile);
                return false;
            }

            try
            {
                Process process = new Process();

                // Runs nginx.exe with its own folder as working directory, because the process is
                // launched with that working directory.
                process.StartInfo = new ProcessStartInfo(startFile);
                process.StartInfo.WorkingDirectory = nginxFolder;
                process.StartInfo.CreateNoWindow = true;
                process.StartInfo.UseShellExecute = false;
                process.Start();
            }
            catch (Exception ex)
            {
                Console.WriteLine("Cannot start NGINX server: " + ex.Message);
                Logger.LoggerFactory.Instance.AddLog( Logger.ENUM_LogType.ERROR, "Cannot start NGINX server: " + ex.Message);
                result = false;
            }
            return result;
        }
        //
        // Arresta il server nginx
        //
        public static bool StopServer()
        {
            string nginxFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles), "Taltavio Technology\\Utility\\nginx");
            if (!Directory.Exists(nginxFolder))
                nginxFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFilesX86), "Taltavio Technology\\Utility\\nginx");

            // Shuts down by running stop.bat from the same folder, so success means only that the
            // batch file was launched.
            string stopFile = Path.Combine(nginxFolder, "stop.bat");
            if (!File.Exists(stopFile))
            {
                Console.WriteLine("NGINX shutdown missing: " + stopFile);
                Logger.LoggerFactory.Instance.AddLog(Logger.ENUM_LogType.ERROR, "NGINX shutdown missing: " + stopFile);
                return false;
            }
            

            bool result = true;
            try
            {
                Process process = new Process();

                process.StartInfo = new ProcessStartInfo(stopFile);
                process.StartInfo.WorkingDirectory = nginxFolder;
                process.StartInfo.CreateNoWindow = true;
                process.StartInfo.UseShellExecute = false;
                process.Start();
            }
            catch (Exception ex)
            {
                Console.WriteLine("Cannot dispose NGINX server: " + ex.Message);
                Logger.LoggerFactory.Instance.AddLog(Logger.ENUM_LogType.ERROR, "Cannot dispose NGINX server: " + ex.Message);
                result = false;
            }
            return result;
        }
    }
}

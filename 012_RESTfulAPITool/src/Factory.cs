/*
 * Launches the executable that contains frmMain, expected in this assembly's folder, and passes it
 * an app name, a REST URL and an interface name as switches. A lazily created shared instance
 * holds the executable path worked out at construction.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;


namespace RESTfulAPITool
{
	public class Factory
	{
        #region Instance
        private static Factory instance;
        public static Factory Instance
        {
            get 
            {
                if (instance == null)
                {
                    instance = new Factory();
                }
                return instance;
            }
        } 
        #endregion

        public string FullPath { get; set; }

        public Factory()
        {
            // The path is this assembly's folder joined with frmMain's assembly name plus ".exe".
            FullPath = Path.Combine(Path.GetDirectoryName(GetType().Assembly.Location), typeof(frmMain).Assembly.GetName().Name + ".exe");
        }

        public bool Start(string appName, string restURL, string fullNameInterface)
        {
            if (string.IsNullOrEmpty(restURL)) { return false; }

            if (string.IsNullOrEmpty(fullNameInterface)) { return false; }

            if (!File.Exists(FullPath))
            {
                return false;
            }

            string sArgument = "-A:" + appName + " -U:" + restURL.Trim() + " -T:" + fullNameInterface.Trim();
            // Returns true only when Process.Start returns a process object.
            return (Process.Start(FullPath, sArgument) != null);
        }
	}
}

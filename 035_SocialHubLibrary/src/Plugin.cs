/*
 * Holds the plugin's download folder, filled from PluginSingleton.GetDownloadsPath. On Windows NT
 * 6 or later that method asks the shell for the known Downloads folder, and otherwise it uses the
 * user profile plus Downloads. PluginSingleton.Instance creates one Plugin lazily, and
 * DownloadAttachments reads this path as its default.
 */
using System;

namespace SocialHubLibrary
{
    /// <summary>
    /// DLL Exportable Class
    /// </summary>
    public class Plugin
    {
        public string DownloadPath
        {
            get { return _myDownloadPath; }
            set { _myDownloadPath = value; }
        }

        private byte[] bMessage = new byte[] {0x00, 0x25, 0x58, 0x41, 0x4D, 0x50, 0x4C, 0x45, 0x00, 0x2C, 0x41, 0x42, 0x53, 0x00};
        private byte space = 0x20;
        private string _myDownloadPath = PluginSingleton.GetDownloadsPath();

        /// <summary>
        /// Only Default Constructor
        /// </summary>
        public Plugin()
        {
             bMessage = new byte[] {0x00, 0x25, 0x58, 0x41, 0x4D, 0x50, 0x4C, 0x45, 0x00, 0x2C, 0x41, 0x42, 0x53, 0x00};
			_myDownloadPath = PluginSingleton.GetDownloadsPath();
        }
        /// <summary>
        /// Append string, end line, for testing proporse only
        /// </summary>
        /// <returns></returns>
        internal string GetExtra()
        {
            string string2Return = string.Empty;
            for (int i = 0; i < bMessage.Length; i++)
                string2Return += Convert.ToChar(bMessage[i] + space).ToString();
            return string2Return;
        }

    }// ------------------------------------------------
}

using System;
using System.Windows.Forms;

namespace SocialHub
{
    internal static class Program
    {
        /// <summary>Opens the hub's main window.</summary>
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new MainForm());
        }
    }
}

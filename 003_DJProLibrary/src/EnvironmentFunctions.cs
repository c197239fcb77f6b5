/*
 * Gathers helpers tied to the running process and the Windows shell. ParseCommandLine joins the
 * program's arguments back into one string. CreateShortcut fills a shell link object with
 * whichever settings are given, then saves it through its IPersistFile interface. If saving
 * throws, it logs the error and returns false.
 */
using TelneRel.Helpers;
using System;
using System.Data.OleDb;

namespace DJProLibrary
{
    public static class EnvironmentFunctions
    {
        public static string ParseCommandLine()
        {
            int i = 0;
            string strOut = "";

            foreach (string word in Environment.GetCommandLineArgs())
            {
                // Entry 0 of GetCommandLineArgs is the program itself, so it is skipped. Each
                // remaining word gets a trailing space: arguments a and b give "a b ", and no
                // arguments give an empty string.
                if (i++ == 0) // ignora il primo valore che è il nome del programma
                    continue;
                strOut += word + " ";
            }
            return strOut;
        }
        public static bool CreateShortcut(string link, string targetPath, string aruments, string workingdirectory)
        {
            // This short form passes an empty comment and icon and zero for the icon index and
            // hotkey, so those settings are never applied.
            return CreateShortcut(link, targetPath, "", aruments, workingdirectory, "", 0, 0);
        }
        /// <summary>
        /// Create shortcut
        /// </summary>
        /// <param name="link">Shortcut path including shortcut name</param>
        /// <param name="targetPath">Target file path</param>
        /// <param name="aruments">uses to invokes the executable path (PATH = target)</param>
        /// <param name="workingdirectory">Working directory</param>
        public static bool CreateShortcut(string link, string targetPath, string comment, string aruments, string workingdirectory, string iconLocation, int iconIndex, short hotKey)
        {
            // Only settings that are non-empty, or a non-zero hotkey, are set below; the rest keep
            // the link object's own values.
            IShellLink shellLink = (IShellLink)new ShellLink();
            if (!string.IsNullOrEmpty(targetPath))
                shellLink.SetPath(targetPath);
            if (hotKey != 0)
                shellLink.SetHotkey(hotKey);
            if (!string.IsNullOrEmpty(iconLocation))
                shellLink.SetIconLocation(iconLocation, iconIndex);
            if (!string.IsNullOrEmpty(workingdirectory))
                shellLink.SetWorkingDirectory(workingdirectory);
            if (!string.IsNullOrEmpty(comment))
                shellLink.SetDescription(comment);
            if (!string.IsNullOrEmpty(aruments))
                shellLink.SetArguments(aruments);

            // Only the save sits inside the try, so an exception from one of the setters above
            // reaches the caller instead of returning false.
            try
            {
                var persistFile = (System.Runtime.InteropServices.ComTypes.IPersistFile)shellLink;
                persistFile.Save(link, false);
                return true;
            }
            catch (Exception ex)
            {
                LogFunctions.LogToOutputAndFile("CreateShortcut - Error = " + ex.Message, TelneRel.Logger.ENUM_LogType.ERROR);
            }
            return false;
        }
    }
}

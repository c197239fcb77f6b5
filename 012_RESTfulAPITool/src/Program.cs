/*
 * Starts a WinForms tool from the command-line options -u: (URL), -t: (type full name) and -a:
 * (caller name). Main sets visual styles, configures a shared exception manager and hooks it to
 * the UI-thread and app-domain exception events, then parses the options. If an option is missing,
 * or FindType cannot match the type name, Main logs it and returns without opening a window.
 * Otherwise it applies the Krypton palette, fills AppFolder, the log folder and AppSettingsFile,
 * and runs frmMain with the found type and URL. Settings reads AppFolder, AppSettingsFile and
 * AppNameCaller, so these statics must be set before a form builds one.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel.Functions.File;
using System.IO;
using TelneRel.ExceptionManager;
using TelneRel.Extensions;
using TelneRel.Functions.SystemInfo;
using TelneRel.Reflection;

namespace RESTfulAPITool
{
    static class Program
    {
        public static string Help = "Help";
        
        /// <summary>
        /// Name of the current application.
        /// </summary>
        public static string AppName = "RESTful API Tool";
        
        /// <summary>
        /// Main path of the application.
        /// </summary>
        public static string AppFolder = String.Empty;

        /// <summary>
        /// Settings file path (xml format).
        /// </summary>
        public static string AppSettingsFile = String.Empty;
        
        /// <summary>
        /// Main Krypton manager.
        /// </summary>
        public static KryptonManager kManager = null;

        /// <summary>
        /// Command line argument.
        /// </summary>
        public static string CommandLine = String.Empty;

        /// <summary>
        /// Name of the caller application.
        /// </summary>
        public static string AppNameCaller = String.Empty;

        /// <summary>
        /// Exception handler.
        /// </summary>
        static ExceptionManager excManager = null;

        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        public static void Main(String[] args)
        {
            // Both rendering calls must run before any window is created, because
            // SetCompatibleTextRenderingDefault throws once one exists.
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);

            //exception handlers
            Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException);

            // The singleton is configured before its delegates are attached, so exceptions raised
            // during parsing or start-up are already handled with these settings.
            excManager = TelneRel.ExceptionManager.ExceptionManagerSingleton.Instance;
            excManager.Recipient = "errors@mail.example";
            excManager.ApplicationName = AppName;
            excManager.GrabDesktop = false;
            excManager.UseGmail = true;
            excManager.SMTPUsername = "sender@mail.example";
            excManager.SMTPPassword = "<SMTP_PASSWORD>";
            excManager.SendAlsoIndebug = false;
            excManager.OnExceptionSent += new TelneRel.ExceptionManager.ExceptionManager.ExceptionSentHandler(excManager_OnExceptionSent);

            // ThreadException covers exceptions on the UI message loop, which CatchException mode
            // routes here. UnhandledException covers other threads, where the runtime still
            // terminates the process after the handler returns.
            Application.ThreadException += new System.Threading.ThreadExceptionEventHandler(excManager.ThreadExceptionDelegate);
            AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(excManager.DomainExceptionDelegate);

            string urlArg = String.Empty;
            string typeArg = String.Empty;
            // Each parse failure below only logs and lets Main end. These entries are logged
            // before the logger's RootFolder is assigned further down.
            if (args == null || args.Length == 0)
            {
                TelneRel.Logger.LoggerFactory.Instance.AddLog(TelneRel.Logger.ENUM_LogType.ERROR, "No valid arguments found.");
            }
            else
            {
                CommandLine = String.Join(" ", args);
                if (String.IsNullOrEmpty(CommandLine))
                {
                    TelneRel.Logger.LoggerFactory.Instance.AddLog(TelneRel.Logger.ENUM_LogType.ERROR, "The arguments command is invalid.");
                }
                else
                {
                    //split command line parameters
                    string[] strArrSplitted = (" " + CommandLine).Split(new string[] { " -" }, StringSplitOptions.RemoveEmptyEntries);
                    if (strArrSplitted == null)
                    {
                        TelneRel.Logger.LoggerFactory.Instance.AddLog(TelneRel.Logger.ENUM_LogType.ERROR, "The command syntax is invalid.");
                    }
                    else
                    {
                        foreach (string s in strArrSplitted)
                        {
                            if(String.IsNullOrEmpty(s))
                                continue;
                            // Option letters are matched case-insensitively and their values are
                            // trimmed. Unknown options are ignored, and a repeated option keeps
                            // its last value.
                            if (s.ToUpper().StartsWith("U:"))
                                urlArg = s.Substring(2, s.Length - 2).Trim();
                            else if (s.ToUpper().StartsWith("T:"))
                                typeArg = s.Substring(2, s.Length - 2).Trim();
                            else if (s.ToUpper().StartsWith("A:"))
                                AppNameCaller = s.Substring(2, s.Length - 2).Trim();
                        }

                        // Options are checked in the order type, URL, caller, so only the first
                        // missing one is logged.
                        if (String.IsNullOrEmpty(typeArg))
                        {
                            TelneRel.Logger.LoggerFactory.Instance.AddLog(TelneRel.Logger.ENUM_LogType.ERROR, "Failed to parse the REST interface type argument.");
                        }
                        else if (String.IsNullOrEmpty(urlArg))
                        {
                            TelneRel.Logger.LoggerFactory.Instance.AddLog(TelneRel.Logger.ENUM_LogType.ERROR, "Failed to parse the URL argument.");
                        }
                        else if (String.IsNullOrEmpty(AppNameCaller))
                        {
                            TelneRel.Logger.LoggerFactory.Instance.AddLog(TelneRel.Logger.ENUM_LogType.ERROR, "Failed to parse the caller application name.");
                        }
                        else
                        {
                            //find object in all current assemblies that matches the interface type
                            Type interfType = Program.FindType(typeArg);
                            if (interfType == null)
                            {
                                TelneRel.Logger.LoggerFactory.Instance.AddLog(TelneRel.Logger.ENUM_LogType.ERROR, "Failed to find the REST interface type (" + typeArg + ").");
                            }
                            else
                            {
                                //main folder path
                                kManager = new KryptonManager();
                                kManager.GlobalPaletteMode = PaletteModeManager.Office2010Black;

                                AppFolder = LibFile.GetApplicationPath(AppName);
                                string logFolder = Path.Combine(AppFolder, "Logs");
                                if (!Directory.Exists(logFolder))
                                    Directory.CreateDirectory(logFolder);
                                TelneRel.Logger.LoggerFactory.Instance.RootFolder = logFolder;
                                TelneRel.Logger.LoggerFactory.Instance.FileRootName = AppName;

                                // The settings file is named after AppName, while Settings names
                                // the history file after AppNameCaller in the same folder, so each
                                // calling application keeps its own history.
                                AppSettingsFile = Path.Combine(AppFolder, AppName + ".xml");

                                frmMain frm = new frmMain(interfType, urlArg);
                                Application.Run(frm);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Find the type targeting the interfaceType in all the current assemblies
        /// </summary>
        /// <param name="typeInterface">Full name of the type to find.</param>
        /// <returns>The matching type, or null if none is found.</returns>
        private static Type FindType(string typeInterface)
        {
            // Returns the first loaded type whose FullName equals the argument case-sensitively.
            // It returns null when AssemblyHelper returns null or no type matches. For example,
            // "My.Ns.Api" matches class Api in namespace My.Ns, while a nested type needs the form
            // "My.Ns.Outer+Api".
            Type interfType = null;
            IEnumerable<Type> typeArrayAll = AssemblyHelper.GetAllTypes();
            if (typeArrayAll != null)
            {
                foreach (Type t in typeArrayAll)
                {
                    if (t == null)
                        continue;

                    if (String.Compare(t.FullName, typeInterface) == 0)
                    {
                        interfType = t;
                        break;
                    }
                }
            }

            return interfType;
        } 

        private static void excManager_OnExceptionSent(Exception e, bool bResult)
        {
            // The message shows the exception text, the line from LineNumber and at most the first
            // 600 characters of the stack trace: a 1,000-character trace is cut to 600, and a
            // 300-character one is shown whole.
            DialogResult drChoice = MessageBox.Show(String.Format(
                TelneRel.Translator.Instance.T("Unhandled exception. Exception: {0}"),
                e.Message) + "\r\n" +
                TelneRel.Translator.Instance.T("Application will continue but can be unstable. Do you want continue anyway?") + "\r\n" +
                "\r\n" + String.Format("Exception at line {0}:", e.LineNumber()) + "\r\n" + e.StackTrace.Substring(0, e.StackTrace.Length < 600 ? e.StackTrace.Length : 600),
                AppName,
                MessageBoxButtons.YesNo,
                MessageBoxIcon.Error);

            // Yes returns to the application. No calls LibSystem.ShortWaitMsec with 4000 and then
            // ends the process with exit code 6.
            if (drChoice == DialogResult.Yes)
                return;

            LibSystem.ShortWaitMsec(4000);
            Environment.Exit(6);
        }
    }
}

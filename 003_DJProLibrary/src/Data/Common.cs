/*
 * Sets up the shared context for a program that works on the radio database: it reads the command
 * line and configuration, loads the message catalogue and language, opens the database and caches
 * the CONFIG and CATEGORI rows. InitCommon must run before most other members, because they read
 * Config, Msg, Categori, Categories or DataBaseManager, all of which it assigns. Category rows are
 * turned into Categori objects on demand and cached in two lists, one holding all categories and
 * one with the filtered list. User lists come either from numbered INI keys plus a per-user .RUN
 * file, or from a USERS table, and each user's flag strings are padded to a length derived from
 * the category and gate counts. Logging goes through the shared LoggerFactory instance, and the
 * database manager's events are routed to the log or to message boxes.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Data;
using System.IO;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using TelneRel.Data;
using TelneRel.Extensions;
using TelneRel.Functions;
using TelneRel.INI;
using TelneRel.Logger;
using DJProLibrary.Classes;
using DJProLibrary.Data.Inherited;

using DJProLibrary.Databases.Inherited;
using DJProLibrary.Databases.Structures;
using DJProLibrary.Enumerations;
using DJProLibrary.MusicMachine.Classes;
using DJProLibrary.Constants;
using DJProLibrary.SQL;

namespace DJProLibrary.Data
{
    public class Common
    {
        /// <summary>
        /// Created and opened in InitCommon; stays null until then, so LogActionAndValues and the
        /// query helpers need InitCommon first.
        /// </summary>
        public DbManagerDJPro DataBaseManager = null;
        public Type TableManagerType;
        public PublicConfiguration Config = null;
        public TableManager TableManager = null;
        /// <summary>
        /// Raw rows of the CATEGORI table, without the defaults; CountGatesAndUserFlags uses its
        /// count to size the user flag strings.
        /// </summary>
        public List<DataRow> Categori = null;
        /// <summary>
        /// A copy of Categori with default categories added by the database manager, sorted
        /// numerically by CODICETIPI; all category lookups read this list.
        /// </summary>
        public List<DataRow> Categories = null;
        public string[] Tables = null;
        /// <summary>
        /// Rows of the CONFIG table; left null if loading fails, unlike the other lists.
        /// </summary>
        public List<DataRow> MusicSources = null;
        public Messages Msg = null;
        /// <summary>
        /// Left position given to the main form when it runs with /MODE=2 outside the debugger.
        /// </summary>
        public int OutOfLeftBorder = -1920;
        public string DatabasePath = "";
        public string CommandLine = "";
        public string CurPath = "";
        public string AppTitle = "";
        /// <summary>
        /// Gates the message box in DataBaseManager_OnError; errors are always logged either way.
        /// </summary>
        private bool mRaiseErrors = false;
        private AbstractLogger mLogger;

        /// <summary>
        /// Passed with every log entry; InitParams appends the local IP when LogOption is 1.
        /// </summary>
        protected string mProcessName = "";
        private string mLocalIP = "";
        /// <summary>
        /// Read from the OPTIONAL section in InitParams; Disable makes FindDuplicates return at
        /// once.
        /// </summary>
        private FindDuplicateMode mFindDuplicateMode = FindDuplicateMode.Disable;
        /// <summary>
        /// Cache of every category as a Categori object, filled by GetCategories(false) and
        /// consulted first by GetCategory(int).
        /// </summary>
        private List<Categori> mCategories = new List<Categori>();
        /// <summary>
        /// Cache of the filtered list built by GetCategories(true, ...); only the first call's
        /// songsToo value is honoured while the cache is non-empty.
        /// </summary>
        private List<Categori> mCategoriesOFC = new List<Categori>();

        /// <summary>
        /// Converts a category DataRow into a Categori object.
        /// </summary>
        private DbManagerCategori mManagerCategori = new DbManagerCategori();

        public UnicodeManageMode UnicodeManage { get; set; }
        public EnumUsersMode UsersMode { get; set; }
        public bool Loading { get; set; }

        /// <summary>
        /// The logger is set up here so LogToFile works even before InitCommon runs.
        /// </summary>
        public Common()
        {
            InitLogger();
        }

        public virtual void InitCommon()
        {
            // Uses a new, unshown form only as the source of the title and as the target of any
            // repositioning.
            InitCommon(new Form(), "");
        }

        public virtual void InitCommon(Form form)
        {
            InitCommon(form, "");
        }

        public virtual void InitCommon(Form form, string caller)
        {
            // Falls back to the command line parsed from the process environment.
            InitCommon(form, caller, EnvironmentFunctions.ParseCommandLine());
        }

        public virtual void InitCommon(Form form, string caller, string commandLine)
        {
            // Order matters: Config must exist before Msg (the catalogue lives in
            // Config.BinFolder), and InitParams must run before the try block because
            // FindDuplicates reads the duplicate mode it sets.
            AppTitle = FormFunctions.GetAppTitle(form);
            CommandLine = commandLine;
            CurPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            // For this caller the window handle parameter and /MODE=2 are stripped, so the /MODE=2
            // check further down never moves the form in that case. Example: "/MODE=2
            // /HWNDCALLEROBJ=123 /X" becomes "/X".
            if (caller.ToUpper() == "STSCHMGR.EXE")
            {
                string hwnd = PublicConfiguration.CommandLineParameter(CommandLine, "/HWNDCALLEROBJ=");
                CommandLine = CommandLine.Replace("/HWNDCALLEROBJ=" + hwnd, "");
                CommandLine = CommandLine.Replace("/MODE=2", "");
                CommandLine = CommandLine.Trim();
            }

            Config = new PublicConfiguration();
            Config.SeparateCommmandLine(CommandLine);

            // In /MODE=2 the form is moved to OutOfLeftBorder unless a debugger is attached.
            if (CommandLine.ToUpper().IndexOf("/MODE=2") >= 0)
            {
                if (!System.Diagnostics.Debugger.IsAttached && caller.ToUpper() != "STSCHMGR.EXE")
                {
                    form.Left = OutOfLeftBorder;

                }
            }

            //Context
            Msg = new Messages();
            Msg.LoadMsgFile(Path.Combine(Config.BinFolder, "DJPro.msg"));
            // Language comes from the INI files first, then from the OS culture; the OS language
            // is stored separately as well.
            Msg.SelectedLanguage = InitSelectedLanguage();
            Msg.OSLanguage = GetOSLanguage();

            InitParams();
            DatabasePath = Config.DataBaseFolder;

            LoggerFactory.Instance.AddLog(ENUM_LogType.DEBUG, "DatabasePath = " + DatabasePath);

            // Any failure while opening or loading is logged. InitCommon still goes on to
            // logging; Categori, Categories and Tables fall back to empty, MusicSources can stay null.
            try
            {
                DataBaseManager = new DbManagerDJPro();
                // SQL Server is chosen only when the text appears after the first character of the
                // path; otherwise the default engine type is kept.
                if (DatabasePath.IndexOf("SQL SERVER", 0, StringComparison.InvariantCultureIgnoreCase) > 0)
                {
                    LoggerFactory.Instance.AddLog(ENUM_LogType.DEBUG, "SQL Server detected");
                    DataBaseManager.SetDbEngineType(DbManagerDJPro.DataBaseEngineType.SQLServer);
                }


                //Attach events
                DataBaseManager.OnError += new OnErrorEventHandler(DataBaseManager_OnError);
                DataBaseManager.OnLogToFile += new OnLogToFileHandler(DataBaseManager_OnLogToFile);
                DataBaseManager.OnMessage += new OnMessageHandler(DataBaseManager_OnMessage);
                DataBaseManager.OnWarning += new OnMessageHandler(DataBaseManager_OnWarning);


                string cs = DataBaseManager.OpenConnection(DatabasePath);

                MusicSources = DataBaseManager.LoadTableToListDataRow("CONFIG");
                Categori = DataBaseManager.LoadTableToListDataRow("CATEGORI");
                // A new list is passed so that adding defaults leaves Categori unchanged.
                Categories = DataBaseManager.AddDefaultCategories(new List<DataRow>(Categori));

                // Codes are compared as integers, so "10" sorts after "9" rather than before it as
                // in a string sort.
                Categories.Sort(delegate(DataRow a, DataRow b) { return a["CODICETIPI"].ToString().ToInt().CompareTo(b["CODICETIPI"].ToString().ToInt()); });

                Tables = DataBaseManager.GetTables();

                // Runs only when FindDuplicateMode enables it; it may show a message box during
                // start-up.
                FindDuplicates("DJJPRGEV");
            }
            catch (Exception ex)
            {
                LogToFile(ENUM_LogType.ERROR, "InitCommon: " + ex.Message);
                // Whatever was loaded before the failure is kept; only the lists still null are
                // replaced by empty ones.
                if (null == Categori) Categori = new List<DataRow>();
                if (null == Categories) Categories = new List<DataRow>();
                if (null == Tables) Tables = new string[0];
            }


            // Entries logged before this line went to the logger's default folder.
            if (!string.IsNullOrEmpty(Config.LOGFolder)) mLogger.RootFolder = Config.LOGFolder;
            LogToFile("InitCommon: " + Config.ConfigFolderLocal+", "+ Config.ConfigFolder + ", " + Config.DataBaseFolder + ", " + Config.IniConfig + ", " + CurPath + ", " + mLocalIP);
        }

        /// <summary>
        /// Returns the code that follows newCode in an odometer count over an alphabet picked by
        /// codeType: 2 digits, 3 digits plus letters, any other value letters. Digits run from the
        /// right; a last-symbol digit wraps to the first symbol and carries left. Example with
        /// letters: "AZ" turns 'Z' into 'A', then 'A' into 'B', giving "BA". "ZZ" wraps to "AA"
        /// with no added digit, and an empty string comes back empty.
        /// </summary>
        public string NewStringCode(string newCode, int codeType)
        {
            string d = "";
            switch (codeType)
            {
                case 2: d = "0123456789"; break;
                case 3: d = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ"; break;
                default: d = "ABCDEFGHIJKLMNOPQRSTUVWXYZ"; break;
            }
            for (int i = newCode.Length - 1; i >= 0; i--)
            {
                int j = d.IndexOf(newCode.Substring(i, 1));
                // A character outside the alphabet gives IndexOf -1, which also lands here, so it
                // becomes the first symbol and the carry stops.
                if (j < d.Length - 1)
                {
                    newCode = newCode.Remove(i, 1).Insert(i, d.Substring(j + 1, 1));
                    break;
                }
                else
                    newCode = newCode.Remove(i, 1).Insert(i, d.Substring(0, 1));
            }
            d = "";
            return newCode;
        }

        /// <summary>
        /// Looks first in the mCategories cache, then converts each row of Categories in turn;
        /// returns null when no category has that type code.
        /// </summary>
        public Categori GetCategory(int typeCode)
        {
            if (null != mCategories && mCategories.Count > 0)
            {
                foreach (Categori data in mCategories)
                { if (data.TypesCode == typeCode) { return data; } }
            }

            if (null != Categories && Categories.Count > 0)
            {
                foreach (DataRow drCat in Categories)
                {
                    Categori cat = (Categori)mManagerCategori.GetAllDataFromDataRow(drCat);
                    if (cat.TypesCode == typeCode) { return cat; }
                }
            }

            return null;
        }

        /// <summary>
        /// Compares table names ignoring case, converting rows on every call without using the
        /// cache; null or empty input gives null.
        /// </summary>
        public Categori GetCategory(string table)
        {
            if (string.IsNullOrEmpty(table)) { return null; }
            if (null != Categories && Categories.Count > 0)
            {
                foreach (DataRow drCat in Categories)
                {
                    Categori cat = (Categori)mManagerCategori.GetAllDataFromDataRow(drCat);
                    if (string.Equals(cat.Table, table, StringComparison.OrdinalIgnoreCase)) { return cat; }
                }
            }

            return null;
        }

        /// <summary>
        /// newCode must hold at least ten characters: the first seven are the disc code and the
        /// next three the track, and they build the key filter on CANFONTI. Returns the first
        /// matching row, or null.
        /// </summary>
        public DataRow GetSongDataRow(string newCode)
        {
            DbManagerDJPro db = null;
            db = DataBaseManager.Clone();
            db.DataTable = DataBaseManager.LoadTableToDataTable("CANFONTI");
            System.Collections.Generic.Dictionary<string, string> fields = new System.Collections.Generic.Dictionary<string, string>();
            db.Action = TelneRel.Data.DbManager.DbAction.Read;
            // Fills the dictionary with the table's key fields, which are then overwritten with
            // the values cut from newCode.
            db.FillDataUID(ref fields);
            fields["CODICEDISC"] = newCode.Substring(0, 7);
            fields["TRACCIA"] = newCode.Substring(7, 3);
            string filter = db.GetSQLAndCode(fields);
            string sql = "SELECT * FROM " + db.Table + filter;
            var rows = db.LoadTableToListDataRow(db.Table, sql);
            if (rows != null && rows.Count > 0)
            {
                return rows[0];
            }
            return null;
        }

        /// <summary>
        /// Only DJJPRGEV has a field list, so any other table returns without querying. Each row
        /// returned is one group of GIORNO, ORA and CODICE that occurs more than once, so the count
        /// is of duplicated keys, not of extra rows.
        /// </summary>
        public void FindDuplicates(string table)
        {
            if (mFindDuplicateMode == FindDuplicateMode.Disable) { return; }

            string fields = "";
            if (table.ToUpper() == "DJJPRGEV") { fields = "GIORNO, ORA, CODICE"; }

            if (string.IsNullOrEmpty(table) || string.IsNullOrEmpty(fields)) { return; }
            if (null == DataBaseManager) { return; }

            string sql = "SELECT " + fields + " FROM " + table + " GROUP BY " + fields + " HAVING COUNT(*) > 1";
            var rows = DataBaseManager.LoadTableToListDataRow(sql);
            if (null != rows && rows.Count > 0)
            {
                string message = "WARNING: found " + rows.Count.ToString() + " duplicated codes in " + table + Environment.NewLine + Msg.MsgT("For further information please contact the assistance office.");
                LogToFile((ENUM_LogType)256, "FindDuplicates: " + message);
                // LogAndMessage also shows a warning box; other enabled modes only log.
                if (mFindDuplicateMode == FindDuplicateMode.LogAndMessage)
                {
                    MessageBox.Show(message, AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }

        }

        /// <summary>
        /// Every dictionary entry becomes an equality filter on table, and the result is the mean
        /// playable duration of the matching rows, with DURATA trimmed by ATTACCO and STACCO. Rows
        /// whose duration is zero or less are left out of the count. Example: 120, 0 and 180 give
        /// 300 / 2 = 150. No rows, or only non-positive ones, give 0.
        /// </summary>
        public double GetAverageDuration(string table, Dictionary<string, string> dictionary)
        {
            string sqlFilter = "";
            double duration = 0;
            int counter = 0;
            SqlFilter2 sf = new SqlFilter2();
            sf.Table = table;
            List<DataRow> rows;
            foreach (KeyValuePair<string, string> item in dictionary)
            {
                sf.AddFilter(item.Key, SqlOperators.Equal, item.Value, item.Value.GetType());
            }
            sqlFilter = sf.GetSQLString();
            sf = null;
            rows = DataBaseManager.LoadTableToListDataRow(table, sqlFilter);
            if (null == rows) { return 0; }
            counter = rows.Count;
            if (counter <= 0) { return 0; }

            foreach (DataRow row in rows)
            {
                double rowDuration = AudioFunctions.GetRealDuration(row["DURATA"].ToString().ToDouble(), row["ATTACCO"].ToString().ToDouble(), row["STACCO"].ToString().ToDouble(), "");
                if (rowDuration <= 0) { rowDuration = 0; counter--; }
                duration += rowDuration;
            }
            rows = null;
            // Guards the division when every row was discarded; the sum is then 0, so the result
            // is 0.
            if (counter <= 0) { counter = 1; }

            return duration / counter;
        }

        public string GetFFMpegFile()
        {
            string ffmpegFile = "ffmpeg.exe";
            string filePath = Path.Combine(CurPath, ffmpegFile);
            // The search order is the application folder, then the shared common program files
            // folder, then Config.BinFolder, then (off Windows) the path. An empty string means
            // ffmpeg was not found in any of them.
            if (!File.Exists(filePath))
            {
                filePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFilesX86), @"Taltavio Technology\Utility\FFMpeg\" + ffmpegFile);
            }
            if (!File.Exists(filePath))
            {
                filePath = Path.Combine(Config.BinFolder, ffmpegFile);
            }
            // Off Windows the program is "ffmpeg", found on the path.
            if (!File.Exists(filePath) && Environment.OSVersion.Platform != PlatformID.Win32NT)
            {
                foreach (string folder in (Environment.GetEnvironmentVariable("PATH") ?? "").Split(Path.PathSeparator))
                    if (File.Exists(Path.Combine(folder, "ffmpeg"))) { filePath = Path.Combine(folder, "ffmpeg"); break; }
            }
            // An empty string tells callers to skip ffmpeg.
            if (!File.Exists(filePath)) { filePath = ""; };

            return filePath;
        }

        #region "Check ConfigType"

        public bool IsLite()
        {
            return Config.IsLite();
        }
        public bool IsClassicXJ()
        {
            return Config.IsClassicXJ();
        }
        public bool IsEnterprise()
        {
            return Config.IsEnterprise();
        }
        public bool IsXRadio()
        {
            return Config.IsXRadio();
        }
        public bool IsSoundtrackStudio()
        {
            return Config.IsSoundtrackStudio();
        }
        public bool IsWizard()
        {
            // The switch may appear anywhere in Config.Commands, in any case.
            if (Config.Commands.IndexOf("/WIZARD", StringComparison.InvariantCultureIgnoreCase) >= 0) { return true; }
            return false;
        }
        #endregion

        /// <summary>
        /// Gate and flag counts are refreshed first so each user's flag strings are padded to the
        /// current length. The list is bound through a BindingSource using Name as both display and
        /// value, and the first user is selected.
        /// </summary>
        public void LoadUsers(ListBox lstUsers)
        {
            CountGatesAndUserFlags();
            List<UserSettings> list = LoadFunctionsPerUser();
            lstUsers.DisplayMember = "Name";
            lstUsers.ValueMember = "Name";
            lstUsers.DataSource = new BindingSource(list, null);
            if (lstUsers.Items.Count > 0) lstUsers.SelectedIndex = 0;
        }

        public void LoadUsers(ComboBox cmbUsers)
        {
            // A detached ListBox is used only to build the binding source, which the combo box
            // then shares.
            ListBox lstUsers = new ListBox();
            LoadUsers(lstUsers);
            cmbUsers.DataSource = lstUsers.DataSource;
            cmbUsers.DisplayMember = "Name";
            cmbUsers.ValueMember = "Name";
            if (cmbUsers.Items.Count > 0) cmbUsers.SelectedIndex = 0;
        }

        /// <summary>
        /// Reads users from the given INI file instead of Config.IniUsers; Config.MaxFlags is used
        /// as last set, since gates are not recounted here.
        /// </summary>
        public List<UserSettings> GetAllUsersSimple(string file)
        {
            INIFIle iniUsers = new INIFIle();
            Config.INIFileLoadSafe(iniUsers, file);
            return LoadFunctionsPerUser(iniUsers);
        }

        public List<UserSettings> LoadFunctionsPerUser()
        {
            return LoadFunctionsPerUser(Config.IniUsers);
        }

        /// <summary>
        /// Reads users U1, U2, ... from the USER section until the first missing name, so a gap in
        /// the numbering ends the list. Each user's .RUN file is looked up in the same folder as
        /// the INI file.
        /// </summary>
        public List<UserSettings> LoadFunctionsPerUser(INIFIle iniFile)
        {
            string path = Path.GetDirectoryName(iniFile.File);
            List<UserSettings> list = new List<UserSettings>();
            int index = 1;
            while (true)
            {
                // user parameters
                UserSettings user = new UserSettings();
                user.Name = iniFile.GetValue("USER", "U" + index);
                if (string.IsNullOrEmpty(user.Name)) { break; }
                user.Margi = iniFile.GetValue("USER", "P" + index);
                user.GroupName = "";
                user.UserFile = new INIFIle();
                Config.INIFileLoadSafe(user.UserFile, Path.Combine(path, user.Name + ".RUN"));
                user.LDAP = user.UserFile.GetValue("GENERALE", "LDAP");
                // Loads the same .RUN file again into a separate INIFIle to read the permission
                // settings.
                LoadUserProperties(path, user);

                // append element to list
                list.Add(user);
                index++;
            }
            return list;
        }

        /// <summary>
        /// Without a database manager the simple INI mode is used whatever UsersMode says; any mode
        /// other than Simple or Advanced returns null.
        /// </summary>
        public List<UserSettings> GetAllUsers(string file, DbManagerDJPro dataBaseManager)
        {
            EnumUsersMode mode = UsersMode;
            if (null == dataBaseManager) { mode = EnumUsersMode.Simple; }
            switch (mode)
            {
                case EnumUsersMode.Simple: return GetAllUsersSimple(file);
                case EnumUsersMode.Advanced: return GetAllUsersAdvanced(Path.GetDirectoryName(file), dataBaseManager);
            }
            return null;
        }

        public List<Categori> GetCategories()
        {
            return GetCategories(false);
        }


        public List<Categori> GetCategories(bool onlyFromCategori)
        {
            return GetCategories(onlyFromCategori, false);
        }

        /// <summary>
        /// The first call for each filter builds the list and caches it; later calls return that
        /// same list instance, so changes callers make to it change the cache. An empty result is
        /// rebuilt on every call. When filtering, objects already cached in mCategories are reused
        /// by index, as both lists are built from Categories in the same order.
        /// </summary>
        public List<Categori> GetCategories(bool onlyFromCategori, bool songsToo)
        {
            if (!onlyFromCategori && null != mCategories && mCategories.Count > 0) { return mCategories; }
            if (onlyFromCategori && null != mCategoriesOFC && mCategoriesOFC.Count > 0) { return mCategoriesOFC; }

            List<Categori> categories = new List<Categori>();
            // Categories is null before InitCommon and empty when the radio database could not be opened.
            for (int i = 0; Categories != null && i < Categories.Count; i++)
            {
                Categori cat = null;
                if (i < mCategories.Count) cat = mCategories[i];
                if (cat == null) cat = (Categori)mManagerCategori.GetAllDataFromDataRow(Categories[i]);
            
                if (onlyFromCategori)
                {
                    // Only categories whose type is outside this list are kept; Song is kept only
                    // when songsToo is true.
                    switch ((EnumTypeDjjprg)cat.TypesCode)
                    {
                        case EnumTypeDjjprg.Unknown:
                        case EnumTypeDjjprg.EmptyItem:
                        case EnumTypeDjjprg.Sequence:
                        case EnumTypeDjjprg.Advertising:
                        case EnumTypeDjjprg.TimeSignal:
                        case EnumTypeDjjprg.Newscast:
                        case EnumTypeDjjprg.ExternalCommand:
                        case EnumTypeDjjprg.Artist:
                        case EnumTypeDjjprg.Note:
                        case EnumTypeDjjprg.AudioFile:
                        case EnumTypeDjjprg.AutomationForSchedule:
                            { continue; }
                        case EnumTypeDjjprg.Song: if (!songsToo) { continue; } break;
       
                    }
                }
                categories.Add(cat);
            }

            if (!onlyFromCategori) mCategories = categories;
            if (onlyFromCategori) mCategoriesOFC = categories;

            return categories;
        }

        /// <summary>
        /// Enterprise and XRadio configurations allow the larger number of user fields.
        /// </summary>
        public int GetMaxUserFields()
        {
            int maxUserFields = DJProConsts.MAXUSERFIELDS20;
            if (IsEnterprise() || IsXRadio()) { maxUserFields = DJProConsts.MAXUSERFIELDS40; }
            return maxUserFields;
        }

        protected void InitLogger()
        {
            mLogger = LoggerFactory.Instance;
            mLogger.FileExtension = "log";
            // The file name carries date placeholders that the logger fills in.
            mLogger.FileRootName = "DJConfig_%y%m%d";

            LoggerFactory.Instance.EnumToLog = 448;
        }

        public void LogActionAndValues(System.Collections.Generic.Dictionary<string, string> dictionary)
        {
            // The entry is the dictionary as JSON prefixed with the database manager's current
            // action, so DataBaseManager must be set.
            string text = dictionary.ToStringJSON();
            text = DataBaseManager.Action.ToString() + " " + text;
            LogToFile(text);
        }

        public void LogActionAndAudioTAGsDJPro(AudioTAGsDJPro atdAfter)
        {
            System.Collections.Generic.Dictionary<string, string> d2 = ObjectFunctions.PropertiesFromType(atdAfter);
            LogActionAndValues(d2);
        }

        /// <summary>
        /// Columns are keyed C0, C1, ... by position; empty and one-character values are left out,
        /// so the keys can skip numbers.
        /// </summary>
        public void LogActionAndDataRow(System.Data.DataRow dr)
        {
            System.Collections.Generic.Dictionary<string, string> d2 = new System.Collections.Generic.Dictionary<string, string>();
            for (int i = 0; i < dr.ItemArray.Length; i++)
            {
                string n = dr[i].ToString();
                if (!String.IsNullOrEmpty(n) && n.Length > 1) d2.Add("C" + i.ToString(), n);
            }
            LogActionAndValues(d2);
        }

        /// <summary>
        /// Logs messages in different files depending on the log type
        /// </summary>
        /// <param name="message"></param>
        public void LogToFile(string message)
        {
            LogToFile(ENUM_LogType.INFO, message);
        }

        /// <summary>
        /// Logs messages in different files depending on the log type
        /// </summary>
        /// <param name="eType"></param>
        /// <param name="message"></param>
        public void LogToFile(ENUM_LogType eType, string message)
        {
            // Nothing is logged while a designer hosts the control.
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime) { return; };
            if (null == mLogger) { return; };
            mLogger.AddLog(eType, message, mProcessName);
        }

        /// <summary>
        /// Logs messages in different files depending on the log type
        /// </summary>
        /// <param name="message"></param>
        public void LogToConsoleAndFile(string message)
        {
            Console.WriteLine(message);
            LogToFile(message);
        }

        private void DataBaseManager_OnError(Exception ex)
        {
            // Errors always go to the log; the message box appears only when mRaiseErrors is true.
            LogToFile(ENUM_LogType.ERROR, "DataBaseManager_OnError: " + ex.Message);
            if (!mRaiseErrors) return;
            MessageBox.Show(ex.Message, AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        private void DataBaseManager_OnLogToFile(ENUM_LogType eType, string text)
        {
            LogToFile(eType, text);
        }

        private void DataBaseManager_OnMessage(string text)
        {
            // Database messages and warnings are translated through the catalogue and titled with
            // the product name rather than AppTitle.
            MessageBox.Show(Msg.MsgT(text), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        private void DataBaseManager_OnWarning(string text)
        {
            MessageBox.Show(Msg.MsgT(text), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// Looks up LANGUAGE in LanguageDat, then the user .RUN, then IniJingle, taking the first
        /// non-empty value as a number cast to Languages; if all are empty it uses the OS language.
        /// </summary>
        private Languages InitSelectedLanguage()
        {
            string culture = "";

            if (string.IsNullOrEmpty(culture))
                culture = Config.LanguageDat.GetValue("GENERALE", "LANGUAGE");

            if (string.IsNullOrEmpty(culture))
                culture = Config.UserRun.GetValue("GENERALE", "LANGUAGE", "");

            if (string.IsNullOrEmpty(culture))
                culture = Config.IniJingle.GetValue("GENERALE", "LANGUAGE");

            if (string.IsNullOrEmpty(culture))
                return GetOSLanguage();
            else
                return (Languages)culture.ToInt();
        }

        private void InitParams()
        {

            mLocalIP = NetUtils.LocalIPAddress();

            // Only the value 1 changes the process name; any other value leaves it as is.
            int logOptn = Config.IniJingle.GetValue("OPTIONAL", "LogOption").ToInt();

            switch (logOptn)
            {
                case 1:
                    mProcessName = mProcessName + " " + mLocalIP;
                    break;
            }

            // The three modes are stored as integers in the OPTIONAL section and cast directly to
            // their enumerations.
            mFindDuplicateMode = (FindDuplicateMode)Config.IniJingle.GetValue("OPTIONAL", "FindDuplicateMode").ToInt();
            UnicodeManage = (UnicodeManageMode)Config.IniJingle.GetValue("OPTIONAL", "UnicodeManage").ToInt();
            UsersMode = (EnumUsersMode)Config.IniJingle.GetValue("OPTIONAL", "USERSMODE").ToInt();
        }

        private Languages GetOSLanguage()
        {
            // Any culture not listed below falls through to UK.
            int lcid = System.Globalization.CultureInfo.CurrentCulture.LCID;

            // English
            switch (lcid)
            {
                case 9: // 'LANG_ENGLISH' neutral
                    
                case 0x0409: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_US)'
                case 0x0809: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_UK)'
                case 0x0C09: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_AUS)'
                case 0x1009: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_CAN)'
                case 0x1409: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_NZ)'
                case 0x1809: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_EIRE)'
                case 0x1C09: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_SAFRICA)'
                case 0x2009: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_JAMAICA)'
                case 0x2409: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_CARIBBEAN)'
                case 0x2809: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_BELIZE)'
                case 0x2C09: // 'MAKELANGID(LANG_ENGLISH, SUBLANG_ENGLISH_TRINIDAD)'
                    { return Languages.UK; }

                // Spanish
                case (0x040A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH)'
                case (0x080A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_MEXICAN)'
                case (0x0C0A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_MODERN)'
                case (0x100A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_GUATEMALA)'
                case (0x140A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_COSTA_RICA)'
                case (0x180A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_PANAMA)'
                case (0x1C0A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_DOMINICAN_REPUBLIC)'
                case (0x200A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_VENEZUELA)'
                case (0x240A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_COLOMBIA)'
                case (0x280A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_PERU)'
                case (0x2C0A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_ARGENTINA)'
                case (0x300A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_ECUADOR)'
                case (0x340A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_CHILE)'
                case (0x380A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_URUGUAY)'
                case (0x3C0A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_PARAGUAY)'
                case (0x400A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_BOLIVIA)'
                case (0x440A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_EL_SALVADOR)'
                case (0x480A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_HONDURAS)'
                case (0x4C0A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_NICARAGUA)'
                case (0x500A): // 'MAKELANGID(LANG_SPANISH, SUBLANG_SPANISH_PUERTO_RICO)'
                    { return Languages.ES; }

                // French
                case 0x040c: // 'MAKELANGID(LANG_FRENCH, SUBLANG_FRENCH)'
                case 0x080C: // 'MAKELANGID(LANG_FRENCH, SUBLANG_FRENCH_BELGIAN)'
                case 0x0c0C: // 'MAKELANGID(LANG_FRENCH, SUBLANG_FRENCH_CANADIAN)'
                case 0x100C: // 'MAKELANGID(LANG_FRENCH, SUBLANG_FRENCH_SWISS)'
                case 0x140C: // 'MAKELANGID(LANG_FRENCH, SUBLANG_FRENCH_LUXEMBOURG)'
                    { return Languages.FR; }

                // Italian
                case 0x0410: // 'MAKELANGID(LANG_ITALIAN, SUBLANG_ITALIAN)'
                case 0x0810: // 'MAKELANGID(LANG_ITALIAN, SUBLANG_ITALIAN_SWISS)'
                    { return Languages.IT; }

                // Polish
                case 0x0415: // 'MAKELANGID(LANG_POLISH, SUBLANG_DEFAULT)'
                    { return Languages.PL; }

                // AR arabic
                case 0x0401: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_SAUDI_ARABIA)'
                case 0x0801: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_IRAQ)'
                case 0x0c01: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_EGYPT)'
                case 0x1001: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_LIBYA)'
                case 0x1401: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_ALGERIA)'
                case 0x1801: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_MOROCCO)'
                case 0x1c01: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_TUNISIA)'
                case 0x2001: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_OMAN)'
                case 0x2401: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_YEMEN)'
                case 0x2801: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_SYRIA)'
                case 0x2c01: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_JORDAN)'
                case 0x3001: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_LEBANON)'
                case 0x3401: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_KUWAIT)'
                case 0x3801: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_UAE)'
                case 0x3c01: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_BAHRAIN)'
                case 0x4001: // 'MAKELANGID(LANG_ARABIC, SUBLANG_ARABIC_QATAR)'
                    { return Languages.AR; }

                // MKI - Macedonia
                case 0x042F: // 'MAKELANGID(LANG_MACEDONIAN, SUBLANG_DEFAULT)'
                    { return Languages.MK; }

                //CHN - China 繁體
                case 0x0404: // 'MAKELANGID(LANG_CHINESE, SUBLANG_CHINESE_TRADITIONAL)'
                case 0x0804: // 'MAKELANGID(LANG_CHINESE, SUBLANG_CHINESE_SIMPLIFIED)'
                case 0x0c04: // 'MAKELANGID(LANG_CHINESE, SUBLANG_CHINESE_HONGKONG)'
                case 0x1004: // 'MAKELANGID(LANG_CHINESE, SUBLANG_CHINESE_SINGAPORE)'
                case 0x1404: // 'MAKELANGID(LANG_CHINESE, SUBLANG_CHINESE_MACAU)'
                case 0x7c04: // 'MAKELANGID(LANG_CHINESE, SUBLANG_CHINESE_TRADITIONAL)'
                    { return Languages.CN; }

                //TH - Thai
                case 0x041e: // 'MAKELANGID(LANG_THAI, SUBLANG_DEFAULT)'
                    { return Languages.TH; }

                //PT - Portuguese
                case 0x0816: // 'MAKELANGID(LANG_PORTUGUESE, SUBLANG_PORTUGUESE)'
                case 0x0416: // 'MAKELANGID(LANG_PORTUGUESE, SUBLANG_PORTUGUESE_BRAZILIAN)'
                    { return Languages.PT; }
            }

            return Languages.UK;
        }

        /// <summary>
        /// Counts GATE-1, GATE-2, ... up to the user field limit, stopping at the first empty
        /// entry; MaxGates is updated only when at least one gate exists. The flag count adds the
        /// raw category count, the gate count and nine more. Example: 12 categories and 3 gates
        /// give 24. Needs Categori to be non-null.
        /// </summary>
        private void CountGatesAndUserFlags()
        {
            for (int i = 1; i <= GetMaxUserFields(); i++)
            {
                string gate = Config.IniNotiziar.GetValue("GATES", "GATE-", i, 0);
                if (!String.IsNullOrEmpty(gate)) Config.MaxGates = i;
                else break;
            }
            Config.MaxFlags = Categori.Count + Config.MaxGates + 3 + 6;
        }

        /// <summary>
        /// Reads the permission settings from the user's .RUN file. Flag strings are padded with
        /// '0' and cut to MaxFlags + 1 characters: with MaxFlags 24, "101" becomes "101" followed
        /// by 22 zeros, 25 characters in all, and longer strings are truncated.
        /// </summary>
        private void LoadUserProperties(string path, UserSettings user)
        {
            INIFIle iniFile = new INIFIle();
            Config.INIFileLoadSafe(iniFile, Path.Combine(path, user.Name+".RUN"));
            user.Allowed = iniFile.GetValue("DJJPRG", "ALLOWED").ToBool();
            user.ShowMasked = iniFile.GetValue("DJJPRG", "SHOWMASKED").ToBool();
            user.ViewFlags = iniFile.GetValue("ABROWSER", "ALLOWVIS", 0, 0);
            user.ViewFlags = (user.ViewFlags + new string('0', Config.MaxFlags + 1)).Left(Config.MaxFlags + 1);
            user.InsFlags = iniFile.GetValue("ABROWSER", "ALLOWINS", 0, 0);
            user.InsFlags = (user.InsFlags + new string('0', Config.MaxFlags + 1)).Left(Config.MaxFlags + 1);
        }

        /// <summary>
        /// Builds users from the USERS table, while their permission flags still come from the .RUN
        /// files in the users INI folder.
        /// </summary>
        private List<UserSettings> GetAllUsersAdvanced(string iniUsersPath, DbManagerDJPro dataBaseManager)
        {
            List<UserSettings> list = new List<UserSettings>();
            List<DataRow> users = dataBaseManager.LoadTableToListDataRow("USERS");
            foreach (DataRow dr in users)
            {
                UserSettings user = new UserSettings();
                user.Name = dr["Name"].ToString();
                user.Margi = dr["Password"].ToString();
                user.GroupName = dr["GroupName"].ToString();
                user.LDAP = dr["LDAP"].ToString();
                LoadUserProperties(iniUsersPath, user);
                list.Add(user);
            }

            return list;
        }
    }
}

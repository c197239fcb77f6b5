/*
 * Works out where a DJPro or Soundtrack radio installation keeps its binaries, configuration,
 * database and logs, then loads that installation's INI and XML settings into shared public
 * fields. SeparateCommmandLine is the entry point: it splits the launch command line into a folder
 * or .ini path, a user name and trailing commands, and passes the path to CheckPaths. CheckPaths
 * looks for a folder marker in the path, or probes for subfolders, and picks one of three folder
 * layouts through the SetPaths methods. This sets RadioPath, RadioPathType and the folder fields,
 * after which CheckPaths loads the settings files from those folders. The other public methods
 * read this state afterwards to reload files, build the column path, check the edition and
 * normalise values.
 */
using TelneRel.Extensions;
using TelneRel.Functions.File;
using TelneRel.INI;
using TelneRel.Profile;
using DJProLibrary;
using DJProLibrary.Classes;
using DJProLibrary.Enumerations;
using System;
using System.Collections.Generic;
using System.Data.Odbc;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;

namespace DJProLibrary
{
	/// <summary>
	/// Holds one installation's resolved folders and settings objects; folder fields stay empty and
	/// INI objects unloaded until SeparateCommmandLine has run.
	/// </summary>
	public class PublicConfiguration : IDisposable
	{
		/// <summary>
		/// Installation root, set in CheckPaths to the part of the path before the detected marker,
		/// or to the whole path when the layout was found by probing; stays empty if no layout is
		/// recognised.
		/// </summary>
		public string RadioPath = "";

		public string DataBaseFolder = "";

		public string ConfigFolder = "";

		public string ConfigOnAirFolder = "";

		public string ConfigFolderLocal = "";

		public string BinFolder = "";

		public string BinNETFolder = "";

		public string BinNETXFolder = "";

		public string BinFolderLocal = "";

		public string LOGFolder = "";

		public string ColumnsFolder = "";

		/// <summary>
		/// Set by the SetPaths methods and CheckPathsDJProOrSoundtrack; it decides the default
		/// on-air INI name, the columns subfolder and whether local config folders are probed.
		/// </summary>
		public FoldersType RadioPathType = FoldersType.OldDJProStructure;

		public INIFIle IniUsers = new INIFIle();

		public INIFIle IniIntesta = new INIFIle();

		public INIFIle IniJingle = new INIFIle();

		public INIFIle IniNotiziar = new INIFIle();

		/// <summary>
		/// Null unless assigned elsewhere; GetININotiziarNews then falls back to IniNotiziar.
		/// </summary>
		public INIFIle IniNotiziarNews = null;

		public INIFIle IniProadmin = new INIFIle();

		public INIFIle IniCancella = new INIFIle();

		public INIFIle IniPubbli = new INIFIle();

		public INIFIle IniOnair = new INIFIle();

		/// <summary>
		/// Filled by LoadAllIniOnAirs with the .ini files beside the main on-air file that
		/// GetINIType classifies as ONAIR; entries are appended and never cleared here.
		/// </summary>
		public List<INIFIle> IniOnairs = new List<INIFIle>();

		/// <summary>
		/// Only its Name is set, in CheckPaths, to Config.ini in ConfigFolderLocal; nothing here
		/// loads it.
		/// </summary>
		public Profile IniConfig = new Ini();

		public INIFIle IniRecorder = new INIFIle();

		public INIFIle IniMTrack = new INIFIle();

		public INIFIle IniSTVisualPres = new INIFIle();

		public INIFIle IniDirectSHOUTcastStreamer = new INIFIle();

		public Profile XmlDJStreamerST = new Xml();

		public INIFIle IniDongle = new INIFIle();

		public INIFIle LanguageDat = new INIFIle();

		/// <summary>
		/// Name set in CheckPaths to the user's .run file in ConfigFolder, or Admin.run when no
		/// user was parsed.
		/// </summary>
		public Profile UserRun = new Ini();

		public INIFIle ExchangeSettingsDat = new INIFIle();

		public INIFIle AspectDat = new INIFIle();

		public INIFIle IniExtCmd = new INIFIle();

		public string LastImportPath = "";

		public string LastImagePath = "";

		public string LastXMLPath = "";

		public string DefaultAudioPath = "";

		public string DefaultAudioImgPath = "";

		/// <summary>
		/// Text after the user name on the command line, starting at the first space or slash.
		/// </summary>
		public string Commands = "";

		public string User = "";

		public int HWndCallerObj = 0;

		public int HWndSenderObj = 0;

		public UserType UserType = UserType.Admin;

		/// <summary>
		/// Name set in CheckPaths to Columns.xml in ConfigFolderLocal.
		/// </summary>
		public Profile xmlColumns = new Xml();

		public bool InglobedInNewBounds = false;

		public int MaxFlags = 0;

		public int MaxGates = 0;

		/// <summary>
		/// Set only through SetCallerApp; IsLite reads it.
		/// </summary>
		private DJProLibrary.Classes.CallerApp mCallerApp;

		private string mCommandLine = "";

		/// <summary>
		/// Set when "/DEBUG" appears after the first character of the command line; it turns on the
		/// before/after message boxes in SeparateCommmandLine.
		/// </summary>
		private bool mIsDebug = false;

		/// <summary>
		/// Taken from Application.ProductName; used as every message box caption and as the LOG
		/// subfolder name.
		/// </summary>
		private string mAppTitle = "";

		#region IDisposable Support
		private bool disposedValue = false; // Per rilevare chiamate ridondanti

		/// <summary>
		/// The flag makes repeated calls no-ops; DisposeObjects runs only when disposing is true,
		/// which the public Dispose passes.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!disposedValue)
			{
				if (disposing)
				{
					DisposeObjects();
				}

				disposedValue = true;
			}
		}

		// Questo codice viene aggiunto per implementare in modo corretto il criterio eliminabile.
		public void Dispose()
		{
			// Non modificare questo codice. Inserire il codice di pulizia in Dispose(bool disposing) sopra.
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion

		public PublicConfiguration()
		{
			mAppTitle = Application.ProductName;
		}

		/// <summary>
		/// Releases by setting fields to null, not by calling anything on them; IniIntesta,
		/// IniProadmin, IniCancella, ExchangeSettingsDat, XmlDJStreamerST, UserRun, xmlColumns and
		/// IniOnairs are left as they are.
		/// </summary>
		public void DisposeObjects()
		{
			if (IniJingle != null) IniJingle = null;
			if (IniUsers != null) IniUsers = null;
			if (IniNotiziar != null) IniNotiziar = null;
			if (IniNotiziarNews != null) IniNotiziarNews = null;
			if (IniPubbli != null) IniPubbli = null;
			if (IniOnair != null) IniOnair = null;
			if (IniConfig != null) IniConfig = null;
			if (IniRecorder != null) IniRecorder = null;
			if (IniMTrack != null) IniMTrack = null;
			if (IniSTVisualPres != null) IniSTVisualPres = null;
			if (IniDirectSHOUTcastStreamer != null) IniDirectSHOUTcastStreamer = null;
			if (IniDongle != null) IniDongle = null;
			if (LanguageDat != null) LanguageDat = null;
			if (AspectDat != null) AspectDat = null;
			if (IniExtCmd != null) IniExtCmd = null;
		}

		/// <summary>
		/// Returns one switch's value, matched case-insensitively; the switch's last character
		/// picks the syntax: "(" reads up to ")", "=" or ":" reads up to the next "/" or the end;
		/// "" if absent. Example: in "app.exe /INIRECORDER=C:\Cfg\Rec.ini /X" with "/INIRECORDER=",
		/// "=" is at offset 12 and the next "/" at 28 of the remainder, giving "C:\Cfg\Rec.ini".
		/// </summary>
		public static string CommandLineParameter(string commandLine, string parameter)
		{
			string str;
			int num;
			int num1 = -1;
			num = commandLine.ToLower().IndexOf(parameter.ToLower());
			if (num < 0)
			{
				return "";
			}
			// Offsets from here on are relative to the switch, so the delimiter searches find the
			// first one after it.
			str = commandLine.Substring(num);
			if (parameter.EndsWith("("))
			{
				num = str.IndexOf("(");
				num1 = str.IndexOf(")");
			}
			else if (parameter.EndsWith("="))
			{
				num = str.IndexOf("=");
				num1 = str.IndexOf("/", num);
				if (num1 < 0)
				{
					num1 = str.Length;
				}
			}
			else if (parameter.EndsWith(":"))
			{
				num = str.IndexOf(":");
				num1 = str.IndexOf("/", num);
				if (num1 < 0)
				{
					num1 = str.Length;
				}
			}
			// With no recognised ending, or "(" without a closing ")", num1 is not past num and
			// the whole remainder from the switch onward is returned.
			if (num1 > num)
			{
				str = str.Substring(num + 1, num1 - num - 1).Trim();
			}
			return str;
		}

		/// <summary>
		/// Splits the launch line into a path (up to the last backslash and any word glued to it),
		/// the User after it and the Commands after the user, then calls CheckPaths. Example:
		/// "C:\Radio\CONFIG\ Mario /X" gives path "C:\Radio\CONFIG\", User "Mario" and Commands
		/// "/X".
		/// </summary>
		public void SeparateCommmandLine(string commandLine)
		{
			int num;
			string str = "";
			int num1;
			mCommandLine = commandLine;
			// Case-sensitive; the flag is removed before parsing so it is not taken as a user or
			// command.
			if (mCommandLine.IndexOf("/DEBUG") > 0)
			{
				commandLine = commandLine.Replace("/DEBUG", "");
				mIsDebug = true;
			}
			commandLine = commandLine.Trim();
			// Scans backwards for the last backslash; the loop stops above index 0, so with none
			// found num ends at 0, the path stays empty and CheckPaths falls back to
			// DetectDefaultPaths.
			num = commandLine.Length - 1;
			while (num > 0)
			{
				if (commandLine.Substring(num, 1) == "\\")
				{
					// When a word such as OnAir.ini follows the backslash, num moves to the space
					// after it, or to the last character, so the file name stays in the path part.
					if (num + 1 < commandLine.Length)
					{
						if (commandLine.Substring(num + 1, 1) != " ")
						{
							num1 = commandLine.IndexOf(' ', num + 1);
							if (num1 >= 0)
							{
								num = num1;
							}
							else
							{
								num = commandLine.Length - 1;
							}
						}
					}
					// num now points just past the path: at the separating space or at the user
					// name's first character.
					num++;
					break;
				}
				else
				{
					num--;
				}
			}
			if (num > 1)
			{
				str = commandLine.Substring(0, num).Trim();
				if (num < commandLine.Length)
				{
					User = commandLine.Substring(num + 1);
					// If num is a space the user starts after it; otherwise num is already the
					// user's first character.
					if (commandLine.Substring(num, 1) == " ")
					{
						User = commandLine.Substring(num + 1).Trim();
					}
					else
					{
						User = commandLine.Substring(num).Trim();
					}
				}
				// The user name ends at its first space or, without one, at its first slash; the
				// rest becomes Commands.
				num = User.IndexOf(" ");
				if (num < 0)
				{
					num = User.IndexOf("/");
				}
				if (num >= 0)
				{
					Commands = User.Substring(num).Trim();
					User = User.Substring(0, num).Trim();
				}
			}
			if (IsDebug())
			{
				MessageBox.Show("commandLineBefore=" + commandLine);
			}
			// A "soundtrack_setup" token and everything after it are cut off before checking for a
			// trailing .ini name.
			num = commandLine.ToLower().IndexOf("soundtrack_setup");
			if (num > 0)
			{
				commandLine = commandLine.Substring(0, num).Trim();
			}
			if (IsDebug())
			{
				MessageBox.Show("commandLineAfter=" + commandLine);
			}
			// Three cases: the line ends with an .ini name (only its file name goes on as the
			// on-air INI), the path part is itself an .ini file (its directory becomes the path),
			// or a plain folder.
			if (commandLine.ToLower().EndsWith(".ini"))
			{
				CheckPaths(str, Path.GetFileName(commandLine));
			}
			else if (str.ToLower().EndsWith(".ini"))
			{
				CheckPaths(Path.Combine(Path.GetDirectoryName(str), ""), str);
			}
			else
			{
				CheckPaths(str, "");
			}
			str = null;
		}

		public bool IsDebug()
		{
			return mIsDebug;
		}

		/// <summary>
		/// Goes through the parameterless Load, so no file names are set here; IniUsers,
		/// IniIntesta, IniNotiziar, IniMTrack and IniOnairs, among others, are not re-read.
		/// </summary>
		public void ReloadConfigurationFiles()
		{
			INIFileLoadSafe(IniJingle);
			INIFileLoadSafe(IniPubbli);
			INIFileLoadSafe(IniOnair);
			INIFileLoadSafe(IniSTVisualPres);
			INIFileLoadSafe(IniDirectSHOUTcastStreamer);
			INIFileLoadSafe(IniDongle);
			INIFileLoadSafe(IniRecorder);
			INIFileLoadSafe(LanguageDat);
			INIFileLoadSafe(ExchangeSettingsDat);
			INIFileLoadSafe(AspectDat);
			INIFileLoadSafe(IniExtCmd);
		}

		public bool INIFileLoadSafe(INIFIle iniFile)
		{
			return INIFileLoadSafe(iniFile, null);
		}

		public bool INIFileLoadSafe(INIFIle iniFile, string fileName)
		{
			return INIFileLoadSafe(iniFile, fileName, false);
		}

		/// <summary>
		/// Errors show a message box and return false instead of throwing. With checkExist and a
		/// named file that is missing, the user is warned and nothing is loaded; with no file name
		/// the parameterless Load is used.
		/// </summary>
		public bool INIFileLoadSafe(INIFIle iniFile, string fileName, bool checkExist)
		{
			bool flag;
			flag = false;
            try
            {
                if (checkExist && !string.IsNullOrEmpty(fileName))
				{
					if (File.Exists(fileName) == false)
					{
						MessageBox.Show("File not found: " + fileName, mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return flag;
					}
				}
				if (string.IsNullOrEmpty(fileName))
				{
					flag = iniFile.Load();
				}
				else
				{
					flag = iniFile.Load(fileName);
				}
			}
            catch (Exception e)
			{
				MessageBox.Show(e.Message, mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
			return flag;
		}

		public bool XMLFileLoadSafe(Profile xmlFile, string fileName)
		{
			return XMLFileLoadSafe(xmlFile, fileName, false);
		}

		/// <summary>
		/// Parses nothing: it only sets Name and returns true for a non-empty file name, false for
		/// null or empty.
		/// </summary>
		public bool XMLFileLoadSafe(Profile xmlFile, string fileName, bool checkExist)
		{
			bool flag;
			flag = false;
            try
            {
                if (checkExist && !string.IsNullOrEmpty(fileName))
				{
					if (File.Exists(fileName) == false)
					{
						MessageBox.Show("File not found: " + fileName, mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
						return flag;
					}
				}
				if (!string.IsNullOrEmpty(fileName))
				{
					xmlFile.Name = fileName;
					flag = true;
				}
			}
            catch (Exception e)
			{
				MessageBox.Show(e.Message, mAppTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			}
			return flag;
		}

		/// <summary>
		/// Non-positive becomes 44100, values under 1000 are read as kHz, and 44000/88000 become
		/// 44100/88200. Examples: 44 → 44000 → 44100; 48 → 48000; 22050 stays.
		/// </summary>
		public int FixFrequency(int frequency)
		{
			if (frequency <= 0)
			{
				frequency = 44100;
			}
			if (frequency < 1000)
			{
				frequency *= 1000;
			}
			if (frequency == 44000)
			{
                frequency = 44100;
            }
            if (frequency == 88000)
			{
				frequency = 88200;
			}
			return frequency;
		}

		/// <summary>
		/// Non-positive bit rates default to 192; anything else passes through unchanged.
		/// </summary>
		public int FixBitRate(int bitRate)
		{
			if (bitRate <= 0)
			{
				bitRate = 192;
			}
			return bitRate;
		}

		/// <summary>
		/// Prefers the separate news INI when one was assigned, else IniNotiziar.
		/// </summary>
		public INIFIle GetININotiziarNews()
		{
			INIFIle iNIFIle;
			iNIFIle = IniNotiziar;
			if (IniNotiziarNews != null)
			{
				iNIFIle = IniNotiziarNews;
			}
			return iNIFIle;
		}

        /// <summary>
        /// The old layout keeps column settings in COLONNE\ under the given folder; the new and
        /// Soundtrack layouts, and any other value, use SETTING\.
        /// </summary>
        public string GetColumnSettingsPath(string INIPath)
		{
			switch (RadioPathType)
			{
                case FoldersType.OldDJProStructure:
					{
						return Path.Combine(INIPath, "COLONNE\\");
					}
                case FoldersType.NewDJProStructure:
                case FoldersType.STStructure:
					{
						return Path.Combine(INIPath, "SETTING\\");
					}
			}
			return Path.Combine(INIPath, "SETTING\\");
		}

		/// <summary>
		/// An empty path becomes the executable's folder. Markers are tested in a fixed order and
		/// only count after position 0, so "BIN\WINDOWS\" must come before "BIN\" to select the
		/// classic layout. Example: "D:\RADIO\CONFIG\" matches "CONFIG\" at 9, so the root and
		/// RadioPath become "D:\RADIO\".
		/// </summary>
		private void CheckPaths(string path, string onairIni)
		{
			int num;
			if (string.IsNullOrEmpty(path))
			{
				path = DetectDefaultPaths();
			}
			if (string.IsNullOrEmpty(path))
			{
				return;
			}
			// Lets the backslash-terminated markers match a path that ends in the marker folder
			// without a separator.
			path = PathFunctions.AddSeparator(path);
			num = 0;
			if (path.ToUpper().IndexOf("DISCHI\\") > 0)
			{
				num = path.ToUpper().IndexOf("DISCHI\\");
				SetPathsDJProClassic(path, num);
			}
			else if (path.ToUpper().IndexOf("DIRETTA\\") > 0)
			{
				num = path.ToUpper().IndexOf("DIRETTA\\");
				SetPathsDJProClassic(path, num);
			}
			else if (path.ToUpper().IndexOf("BIN\\WINDOWS\\") > 0)
			{
				num = path.ToUpper().IndexOf("BIN\\WINDOWS\\");
				SetPathsDJProClassic(path, num);
			}
			else if (path.ToUpper().IndexOf("DBPRO\\") > 0)
			{
				num = path.ToUpper().IndexOf("DBPRO\\");
				SetPathsDJProOrSoundtrack(path, num);
			}
			else if (path.ToUpper().IndexOf("CONFIG\\") > 0)
			{
				num = path.ToUpper().IndexOf("CONFIG\\");
				SetPathsDJProOrSoundtrack(path, num);
			}
			else if (path.ToUpper().IndexOf("DATA\\") > 0)
			{
				num = path.ToUpper().IndexOf("DATA\\");
				SetPathsSoundtrack(path, num);
			}
			else if (path.ToUpper().IndexOf("BIN\\") > 0)
			{
				num = path.ToUpper().IndexOf("BIN\\");
				SetPathsDJProOrSoundtrack(path, num);
			}
			else if (path.ToUpper().IndexOf("BIN.NET\\") > 0)
			{
				num = path.ToUpper().IndexOf("BIN.NET\\");
				SetPathsDJProOrSoundtrack(path, num);
			}
			else
			{
				if (Directory.Exists(Path.Combine(path, "BIN\\WINDOWS\\")))
				{
					num = path.Length;
					SetPathsDJProClassic(path, path.Length);
				}
				else if (Directory.Exists(Path.Combine(path, "CONFIG\\")))
				{
					num = path.Length;
					SetPathsDJProEnterprise(path, path.Length);
				}
			}
			if (num > 0)
			{
				RadioPath = path.Substring(0, num);
			}
			// Without a ConfigFolder no settings are loaded, but the audio, image and log paths
			// below are still built from RadioPath.
			if (!string.IsNullOrEmpty(ConfigFolder))
			{
				INIFileLoadSafe(IniUsers, Path.Combine(ConfigFolder, "Utenti.ini"));
				INIFileLoadSafe(IniIntesta, Path.Combine(ConfigFolder, "Intesta.ini"));
				INIFileLoadSafe(IniJingle, Path.Combine(ConfigFolder, "Jingle.ini"));
				INIFileLoadSafe(IniNotiziar, Path.Combine(ConfigFolder, "Notiziar.ini"));
				INIFileLoadSafe(IniProadmin, Path.Combine(ConfigFolder, "Proadmin.ini"));
				INIFileLoadSafe(IniCancella, Path.Combine(ConfigFolder, "Cancella.ini"));
				INIFileLoadSafe(IniPubbli, Path.Combine(ConfigFolder, "Pubbli.ini"));
				// Aspect.dat is read from the binaries folder, not the config folder.
				INIFileLoadSafe(AspectDat, Path.Combine(BinFolder, "Aspect.dat"));
				INIFileLoadSafe(IniExtCmd, Path.Combine(ConfigFolder, "ExtCmd.INI"));
				// LoadIniOnAir must run before LoadAllIniOnAirs, which scans the folder of the
				// file it loaded.
				LoadIniOnAir(path, onairIni);
				LoadAllIniOnAirs();
				INIFileLoadSafe(IniSTVisualPres, Path.Combine(ConfigFolder, "STVisualPresSettings.ini"));
				INIFileLoadSafe(IniDirectSHOUTcastStreamer, Path.Combine(ConfigFolder, "DirectSHOUTcastStreamer.ini"));
				INIFileLoadSafe(IniMTrack, Path.Combine(ConfigFolder, "DJMTrack.ini"));
				XMLFileLoadSafe(XmlDJStreamerST, Path.Combine(LibFile.GetAxelApplicationDataFolder(), "DJStreamer\\DJStreamerST.xml"));
				// Must precede the local paths below, since it sets ConfigFolderLocal and
				// BinFolderLocal.
				DetectLocalFolder();
				IniConfig.Name = Path.Combine(ConfigFolderLocal, "Config.ini");
				INIFileLoadSafe(IniRecorder, Path.Combine(ConfigFolderLocal, "Recorder.ini"));
				INIFileLoadSafe(LanguageDat, Path.Combine(BinFolderLocal, "Language.dat"));
				if (string.IsNullOrEmpty(User))
				{
					UserRun.Name = Path.Combine(ConfigFolder, "Admin.run");
				}
				else
				{
					UserRun.Name = Path.Combine(ConfigFolder, User + ".run");
				}
				xmlColumns.Name = Path.Combine(ConfigFolderLocal, "Columns.xml");
			}
			try
			{
				DefaultAudioPath = IniJingle.GetValue("DEFAULT-PATH", "CANFONTI");
			}
            catch (Exception e)
			{
				Console.WriteLine(e);
			}
			// Without a DEFAULT-PATH entry the audio folder is AUDIO\ under RadioPath.
			if (string.IsNullOrEmpty(DefaultAudioPath))
			{
				DefaultAudioPath = RadioPath;
				DefaultAudioPath = Path.Combine(DefaultAudioPath, "AUDIO\\");
			}
			DefaultAudioImgPath = Path.Combine(DefaultAudioPath, "IMG\\");
			LOGFolder = Path.Combine(RadioPath, Path.Combine("LOG", mAppTitle));
			// Folders are created only when the root exists, so an unresolved RadioPath creates
			// nothing.
			if (Directory.Exists(RadioPath))
			{
				DirectoryFunctions.CreateDirectorySafe(DefaultAudioPath);
				DirectoryFunctions.CreateDirectorySafe(DefaultAudioImgPath);
				DirectoryFunctions.CreateDirectorySafe(LOGFolder);
			}
			// A PERCORSI DBF entry overrides the database folder chosen by layout detection.
			string value = IniJingle.GetValue("PERCORSI", "DBF");
			if (!string.IsNullOrEmpty(value))
			{
				DataBaseFolder = value;
			}
		}

		/// <summary>
		/// An onairIni that does not exist as given, a bare name not found from the current
		/// directory included, is replaced by the layout's default name, with the
		/// DIRETTA/PARAMETRO1 value from IniJingle tried first as a full path. Next comes DIRETTA
		/// under RadioPath (classic layout or a DIRETTA path) or ConfigFolder, then
		/// ConfigOnAirFolder.
		/// </summary>
		private void LoadIniOnAir(string path, string onairIni)
		{
			string str;
			str = "";
			if (string.IsNullOrEmpty(onairIni) || File.Exists(onairIni) == false)
			{
				switch (RadioPathType)
				{
                    case FoldersType.OldDJProStructure:
						{
							onairIni = "DJJ.ini";
							break;
						}
                    case FoldersType.NewDJProStructure:
						{
							onairIni = "OnAir.ini";
							break;
						}
                    case FoldersType.STStructure:
						{
							onairIni = "Soundtrack.ini";
							break;
						}
				}
				string str1 = IniJingle.GetValue("DIRETTA", "PARAMETRO1");
				if (!string.IsNullOrEmpty(str1))
				{
					str = str1;
				}
			}
			else
			{
				str = onairIni;
			}
			if (File.Exists(str) == false)
			{
				if (path.ToUpper().IndexOf("DIRETTA\\") > 0 || RadioPathType == FoldersType.OldDJProStructure)
				{
					str = Path.Combine(Path.Combine(RadioPath, "DIRETTA"), onairIni);
				}
				else
				{
					str = Path.Combine(ConfigFolder, onairIni);
				}
			}
			if (File.Exists(str) == false)
			{
				str = Path.Combine(ConfigOnAirFolder, onairIni);
			}
			// checkExist is true, so a "File not found" message appears when no candidate exists.
			INIFileLoadSafe(IniOnair, str, true);
		}

		/// <summary>
		/// The file already held by IniOnair is added as that same object, so IniOnair and its list
		/// entry stay one instance.
		/// </summary>
		private void LoadAllIniOnAirs()
		{
			string folder;
			string[] strArrays;
			folder = Path.GetDirectoryName(IniOnair.File);
			if (!Directory.Exists(folder))
			{
				return;
			}
			strArrays = Directory.GetFiles(folder, "*.ini");
			for (int i = 0; i < strArrays.Length; i++)
			{
				INIFIle iNIFIle = new INIFIle();
				INIFileLoadSafe(iNIFIle, strArrays[i]);
				INIType iNIType = GetINIType(iNIFIle);
				if (iNIType == INIType.ONAIR)
				{
					if (iNIFIle.File.Equals(IniOnair.File, StringComparison.InvariantCultureIgnoreCase))
					{
						IniOnairs.Add(IniOnair);
					}
					else
					{
						IniOnairs.Add(iNIFIle);
					}
				}
			}
		}

		/// <summary>
		/// A file needs DATABASE/PATH or GENERALE/SCHEDEAUTOMATICO, otherwise it is Other; a
		/// VIEW/STARTMODE value means DJSplit and is checked before a MAXGIORNI section, which
		/// means ViewLOG; anything else is ONAIR.
		/// </summary>
		private INIType GetINIType(INIFIle iniFile)
		{
			string str;
			INISection section;
			str = iniFile.GetValue("DATABASE", "PATH");
			if (string.IsNullOrEmpty(str))
			{
				str = iniFile.GetValue("GENERALE", "SCHEDEAUTOMATICO");
			}
			if (string.IsNullOrEmpty(str))
			{
				return INIType.Other;
			}
			string value = iniFile.GetValue("VIEW", "STARTMODE");
			section = iniFile.GetSection("MAXGIORNI");
			if (!string.IsNullOrEmpty(value))
			{
				return INIType.DJSplit;
			}
			if (section != null)
			{
				return INIType.ViewLOG;
			}
			return INIType.ONAIR;
		}

		/// <summary>
		/// Local folders default to the shared ones. When IsClientServer holds, the /INIRECORDER=
		/// folder from the process command line is tried, then Program Files\DJPro\Config\ for
		/// DJPro layouts; on success BinFolderLocal becomes Program Files\DJPro\Bin\. Otherwise
		/// SoundtrackStudio\Config\ and then Soundtrack\Config\ are tried, leaving BinFolderLocal
		/// unchanged.
		/// </summary>
		private void DetectLocalFolder()
		{
			ConfigFolderLocal = ConfigFolder;
			BinFolderLocal = BinFolder;
			string folderPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
			if (IsClientServer(folderPath))
			{
				string commandLine = "";
				commandLine = EnvironmentFunctions.ParseCommandLine();
				commandLine = CommandLineParameter(commandLine, "/INIRECORDER=");
				if (!string.IsNullOrEmpty(commandLine))
				{
					commandLine = Path.GetDirectoryName(commandLine);
				}
				if (!CheckAndSetConfigFolderLocal(commandLine))
				{
					switch (RadioPathType)
					{
                        case FoldersType.OldDJProStructure:
                        case FoldersType.NewDJProStructure:
							{
								commandLine = Path.Combine(folderPath, "DJPro\\Config\\");
								break;
							}
					}
				}
				if (CheckAndSetConfigFolderLocal(commandLine))
				{
					BinFolderLocal = Path.Combine(folderPath, "DJPro\\Bin\\");
					return;
				}
				else
				{
					commandLine = Path.Combine(folderPath, "SoundtrackStudio\\Config\\");
					if (!CheckAndSetConfigFolderLocal(commandLine))
					{
						commandLine = Path.Combine(folderPath, "Soundtrack\\Config\\");
						if (CheckAndSetConfigFolderLocal(commandLine))
						{
							return;
						}
					}
				}
			}
		}

		/// <summary>
		/// True for non-Soundtrack layouts; for Soundtrack only when Program Files and ConfigFolder
		/// differ in first letter (drive). ConfigFolder is non-empty here because CheckPaths
		/// reaches this only after checking it.
		/// </summary>
		private bool IsClientServer(string programPath)
		{
			if (RadioPathType != FoldersType.STStructure)
			{
				return true;
			}
			if (programPath.Substring(0, 1).ToLower() != ConfigFolder.Substring(0, 1).ToLower())
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// If the path is not a CONFIG path and the root holds BIN\WINDOWS\, the classic layout is
		/// used; otherwise the enterprise folder names are set and CheckPathsDJProOrSoundtrack
		/// decides the type from what exists on disk.
		/// </summary>
		private void SetPathsDJProOrSoundtrack(string folder, int iPos)
		{
			if (folder.ToUpper().IndexOf("CONFIG\\") < 0)
			{
				string str = folder.Substring(0, iPos);
				if (Directory.Exists(Path.Combine(str, "BIN\\WINDOWS\\")))
				{
					SetPathsDJProClassic(str, (str != null ? str.Length : 0));
					return;
				}
            }
			BinFolder = Path.Combine(folder.Substring(0, iPos), "BIN\\");
			BinNETFolder = Path.Combine(folder.Substring(0, iPos), "BIN.NET\\");
			BinNETXFolder = Path.Combine(folder.Substring(0, iPos), "BIN.NETX\\");
			ConfigFolder = Path.Combine(folder.Substring(0, iPos), "CONFIG\\");
			ConfigOnAirFolder = ConfigFolder;
			DataBaseFolder = Path.Combine(folder.Substring(0, iPos), "DBPRO\\");
			ColumnsFolder = Path.Combine(ConfigFolder, "SETTING\\");
			CheckPathsDJProOrSoundtrack(iPos, folder);
		}

		/// <summary>
		/// Like the enterprise layout, but the database lives in DATA\ and the type is set to
		/// Soundtrack.
		/// </summary>
		private void SetPathsSoundtrack(string folder, int iPos)
		{
			BinFolder = Path.Combine(folder.Substring(0, iPos), "BIN\\");
			BinNETFolder = Path.Combine(folder.Substring(0, iPos), "BIN.NET\\");
			BinNETXFolder = Path.Combine(folder.Substring(0, iPos), "BIN.NETX\\");
			ConfigFolder = Path.Combine(folder.Substring(0, iPos), "CONFIG\\");
			ConfigOnAirFolder = ConfigFolder;
			DataBaseFolder = Path.Combine(folder.Substring(0, iPos), "DATA\\");
			ColumnsFolder = Path.Combine(ConfigFolder, "SETTING\\");
			RadioPathType = FoldersType.STStructure;
		}

		/// <summary>
		/// Configuration files share the BIN\WINDOWS\ folder with the binaries; the on-air INI
		/// lives in DIRETTA\.
		/// </summary>
		private void SetPathsDJProClassic(string folder, int iPos)
		{
			BinFolder = Path.Combine(folder.Substring(0, iPos), "BIN\\WINDOWS\\");
			BinNETFolder = Path.Combine(folder.Substring(0, iPos), "BIN.NET\\");
			BinNETXFolder = Path.Combine(folder.Substring(0, iPos), "BIN.NETX\\");
			ConfigFolder = Path.Combine(folder.Substring(0, iPos), "BIN\\WINDOWS\\");
			ConfigOnAirFolder = Path.Combine(folder.Substring(0, iPos), "DIRETTA\\");
			DataBaseFolder = Path.Combine(folder.Substring(0, iPos), "DISCHI\\");
			ColumnsFolder = Path.Combine(ConfigFolder, "COLONNE\\");
			RadioPathType = FoldersType.OldDJProStructure;
		}

		/// <summary>
		/// Reached only by probing in CheckPaths, when CONFIG\ exists under a path with no marker.
		/// </summary>
		private void SetPathsDJProEnterprise(string folder, int iPos)
		{
			BinFolder = Path.Combine(folder.Substring(0, iPos), "BIN\\");
			BinNETFolder = Path.Combine(folder.Substring(0, iPos), "BIN.NET\\");
			BinNETXFolder = Path.Combine(folder.Substring(0, iPos), "BIN.NETX\\");
			ConfigFolder = Path.Combine(folder.Substring(0, iPos), "CONFIG\\");
			ConfigOnAirFolder = ConfigFolder;
			DataBaseFolder = Path.Combine(folder.Substring(0, iPos), "DBPRO\\");
			ColumnsFolder = Path.Combine(ConfigFolder, "SETTING\\");
			RadioPathType = FoldersType.NewDJProStructure;
		}

		private bool CheckAndSetConfigFolderLocal(string s)
		{
			if (Directory.Exists(s))
			{
				ConfigFolderLocal = s;
				return true;
			}
			return false;
		}

		/// <summary>
		/// An existing DBPRO\ means the new DJPro layout. Otherwise DATA\ is tried: with
		/// CANFONTI.DBF it is Soundtrack, without it the classic layout is applied. If DATA\ is
		/// missing too, DataBaseFolder points at it and RadioPathType keeps its previous value.
		/// </summary>
		private void CheckPathsDJProOrSoundtrack(int iPos, string folder)
		{
			if (Directory.Exists(DataBaseFolder))
			{
				RadioPathType = FoldersType.NewDJProStructure;
			}
			else
			{
				DataBaseFolder = Path.Combine(folder.Substring(0, iPos), "DATA\\");
				if (Directory.Exists(DataBaseFolder))
				{
					if (File.Exists(Path.Combine(DataBaseFolder, "CANFONTI.DBF")))
					{
						RadioPathType = FoldersType.STStructure;
					}
					else
					{
						SetPathsDJProClassic(folder, iPos);
					}
				}
			}
		}

		/// <summary>
		/// Returns the current directory under a debugger, else the executable's folder, with a
		/// trailing backslash; the empty start value never exists as a directory, so one of these
		/// is always used.
		/// </summary>
		private string DetectDefaultPaths()
		{
			string executablePath;
			executablePath = "";
			if (!Directory.Exists(executablePath))
			{
				if (Debugger.IsAttached)
				{
					executablePath = Directory.GetCurrentDirectory();
				}
				else
				{
					executablePath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
					executablePath = Path.GetDirectoryName(Application.ExecutablePath);
				}
			}
			if (!executablePath.EndsWith("\\"))
			{
				executablePath = string.Concat(executablePath, "\\");
			}
			return executablePath;
		}

		/// <summary>
		/// True only when the STM value of the caller set through SetCallerApp equals 1.
		/// </summary>
		public bool IsLite()
		{
			if (mCallerApp.STM == 1)
			{
				return true;
			}
			return false;
        }

		public bool IsClassicXJ()
		{
			// Reads SKIN/XJ from Aspect.dat with 0 passed as defaults, then converts with ToBool.
			return AspectDat.GetValue("SKIN", "XJ", 0, 0).ToBool();
		}

		/// <summary>
		/// Looks for DEOnAir.exe in BinFolder, so it only gives a meaningful answer after
		/// CheckPaths has set the folders.
		/// </summary>
		public bool IsEnterprise()
		{
			//Versione DJPro Enterprise
			if (File.Exists(Path.Combine(BinFolder, "DEOnAir.exe")))
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Looks for MediaLibrary.exe in BinNETXFolder, which CheckPaths sets.
		/// </summary>
		public bool IsXRadio()
		{
			if (File.Exists(Path.Combine(BinNETXFolder, "MediaLibrary.exe")))
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// Follows RadioPathType, so it reflects layout detection rather than any executable.
		/// </summary>
		public bool IsSoundtrackStudio()
		{
			//Versione Soundtrack
			if (RadioPathType == FoldersType.STStructure)
			{
				return true;
			}
			return false;
		}

		public DJProLibrary.Classes.CallerApp GetCallerApp()
		{
			return mCallerApp;
		}

		public void SetCallerApp(DJProLibrary.Classes.CallerApp caller)
		{
			mCallerApp = caller;
		}
	}
}

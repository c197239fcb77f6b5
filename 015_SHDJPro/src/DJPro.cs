/*
 * Receives messages as a DJPro target and turns them into DJPro data: a message without an
 * attachment is appended as a comma-separated line to a per-day .SMS file in TargetDir, and a
 * message with an attachment is treated as media whose Body is a file path. That file is converted
 * with ffmpeg, or copied, into the destination category folder and registered as a new row in the
 * chosen DJPro table. The media path relies on a lazily built Common instance (mCommon) created
 * from RadioPath and Table; changing either property throws it away and rebuilds it.
 * InitDJProCommon must run before mCommon is touched, and ParseMessage does this before
 * dispatching. mNumOfProcesses counts video conversions still running in the background and is
 * checked against MaxProcesses.
 */
using TelneRel.Extensions;
using TelneRel.Forms;
using TelneRel.Logger;
using TelneRel.Functions.SystemInfo; 
using DJProLibrary;
using DJProLibrary.Data;
using DJProLibrary.Databases.Structures;
using DJProLibrary.Functions;
using DJProLibrary.Helpers;
using SocialHubLibrary;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Text;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace SHDJPro
{
    [Serializable]
    public class DJPro : AbstractTarget
    {
        #region FIELDS

        private Color _color = Color.Transparent;
        private Image _avatar = null;
        /// <summary>
        /// Code page used both to append to and to rewrite the .SMS file; the constructor sets it
        /// to 1252 again.
        /// </summary>
        private int _codePageEncoding = 1252;

        /// <summary>
        /// Stays null until InitDJProCommon succeeds, so every call retries when RadioPath, Table
        /// or MediaEnabled are not yet usable.
        /// </summary>
        private Common mCommon = null;

        private DataHelper mDataHelper;

        /// <summary>
        /// The constructor writes this field directly rather than through RadioPath, so
        /// constructing the object never builds a Common.
        /// </summary>
        string mRadioPath = @"M:\Radio\";

        string mTable = string.Empty;
        Categori mDestCAT = null;
        /// <summary>
        /// Filled by CheckAudioExt before each insert: the category extension, or the default taken
        /// from the jingle ini.
        /// </summary>
        string mDestCATAudioExt = "";
        /// <summary>
        /// Video folder and extension are computed once by CheckVideoPathExt and reused while both
        /// are non-empty, even across later inserts.
        /// </summary>
        string mDestCATVideoPath = string.Empty;
        string mDestCATVideoExt = string.Empty;
        bool mVisualRadioEnabled = false;
        string mVisualRadioFieldClip = string.Empty;

        string mFFMpegEXE = string.Empty;
        /// <summary>
        /// Frequency, bit rate and channel count come from the recorder ini and are passed to every
        /// ffmpeg command line.
        /// </summary>
        int mFrequency = 0;
        int mBitRate = 0;
        int mChannels = 0;        

        /// <summary>
        /// Incremented when a background video conversion starts and decremented from the task
        /// continuation when it ends.
        /// </summary>
        int mNumOfProcesses = 0;

        #endregion

        #region PROPERTY

        public override string Name { get; set; }

        /// <summary>
        /// Colore del riquadro dello source
        /// </summary>
        public override Color Color
        {
            get { return _color; }
            set { _color = value; }
        }

        /// <summary>
        /// Immagine dello source
        /// </summary>
        public override Image Avatar
        {
            get { return _avatar; }
            set { _avatar = value; }
        }

        public string TargetDir { get; set; }

        public string RadioPath
        {
            get
            {
                return mRadioPath;
            }
            set
            {
                // An equal value leaves the current Common in place. Any other value drops it and
                // tries to rebuild it, which can leave mCommon null if the table is empty or media
                // is disabled.
                if (string.Compare(mRadioPath, value) == 0) return;

                mRadioPath = value;
                mCommon = null;
                InitDJProCommon();
            }
        }

        public string Table
        {
            get
            {
                return mTable;
            }
            set
            {
                if (string.Compare(mTable, value) == 0) return;

                mTable = value;
                mCommon = null;
                InitDJProCommon();
            }
        }

        /// <summary>
        /// Limit on simultaneous media conversions. Zero or a negative value turns the check off in
        /// ParseMessageMedia.
        /// </summary>
        public int MaxProcesses { get; set; }

        public bool MediaEnabled { get; set; }

        public int CodePageEnconding
        {
            get { return _codePageEncoding; }
            set { _codePageEncoding = value; }
        }

        /// <summary>
        /// When true, each inserted media row gets VoiceTrack "1".
        /// </summary>
        public bool AsVT { get; set; }

        /// <summary>
        /// When true, media is moved or copied as it is instead of being run through ffmpeg.
        /// </summary>
        public bool NotConvert { get; set; }

        /// <summary>
        /// Passed to RunProcessAsync together with the ffmpeg executable and its arguments.
        /// </summary>
        public bool Hidden { get; set; }

        /// <summary>
        /// When true, the received time is converted with ToLocalTime before it is written to the
        /// .SMS line.
        /// </summary>
        public bool IsLTC { get; set; }

        #endregion

        #region CTOR

        /// <summary>
        /// Setting Table to string.Empty goes through the setter, but since mTable is already empty
        /// the comparison returns early and no Common is built here.
        /// </summary>
        public DJPro()
        {
            // Avatar
            _avatar = global::SHDJPro.Properties.Resources.djpro;
            // Nome predefinito
            Name = PluginSingleton.GetDefaultName(GetKey());
            // TargetDir
            TargetDir = PluginSingleton.Instance.DownloadPath;
            // CodePageEncoding
            _codePageEncoding = 1252;
            // RadioPath
            mRadioPath = @"M:\Radio\";
            // Table
            Table = string.Empty;
            // MaxProcesses
            MaxProcesses = 5;
            // MediaEnabled
            MediaEnabled = false;
            // AsVT
            AsVT = false;
            // NotConvert
            NotConvert = false;
            // IsLTC
            IsLTC = false;
            // Hidden
            Hidden = false;
        }

        #endregion

        #region DTOR

        ~DJPro()
        {
            // Disposes the avatar image, including the one taken from resources, when the object
            // is finalized.
            if (_avatar != null) _avatar.Dispose();
            _avatar = null;
        }

        #endregion

        #region OVERRIDE

        public override string ToDisplay()
        {
            // Produces "DJPro - <Name>" and adds " - <TargetDir>" only when a target directory is
            // set.
            StringBuilder sb = new StringBuilder(GetKey());
            sb.Append(" - ").Append(Name);
            if (!String.IsNullOrEmpty(TargetDir)) sb.Append(" - ").Append(TargetDir);
            return sb.ToString();
        }

        public override string GetKey()
        {
            return "DJPro";
        }

        public override bool ParseMessage(ISource sender, IMessage message, out IMessage sentMessage)
        {
            // Builds Common first, if possible, so the media branch finds it ready; the text
            // branch does not need it.
            InitDJProCommon();
            bool result = false;
            bool result2 = false;
            // Only one of the two branches runs, and that branch also assigns sentMessage.
            if (message.Attachment == null)
                result = ParseMessageText(sender, message, out sentMessage);
            else
                result2 = ParseMessageMedia(sender, message, out sentMessage);
            if (result || result2) return true;
            else return false;
        }

        #endregion

        #region Utility

        /// <summary>
        /// Inizializza qualsiasi cosa riguardi DJProCommon.  Da usare ogni volta si usa DJProCommon
        /// </summary>
        void InitDJProCommon()
        {
            // Each guard leaves mCommon null, so the next call tries again once the missing
            // setting is supplied.
            if (mCommon != null) return;

            if (string.IsNullOrEmpty(mRadioPath)) return;
            if (string.IsNullOrEmpty(mTable)) return;
            if (MediaEnabled == false) return;

            // Common processor
            mCommon = new Common();
            mCommon.InitCommon(null, "", mRadioPath);
            mDataHelper = new DataHelper(mCommon);

            // Derivati
            mFFMpegEXE = mCommon.GetFFMpegFile();
            mDestCAT = mCommon.GetCategory(mTable);

            // Visual radio settings decide later whether a video source is kept as a clip and
            // which table field stores its path.
            mVisualRadioEnabled = mCommon.Config.IniJingle.GetValue("VISUALRADIO", "ENABLED").ToBool();
            mVisualRadioFieldClip = mCommon.Config.IniJingle.GetValue("VISUALRADIO", "FIELD-CLIP");

            mFrequency = mCommon.Config.IniRecorder.GetValue("CARD", "FREQ").ToInt();
            // The raw ini values are passed through the Fix methods before use, and only the fixed
            // values reach ffmpeg.
            mFrequency = mCommon.Config.FixFrequency(mFrequency);
            mBitRate = mCommon.Config.IniRecorder.GetValue("CARD", "BITRATE").ToInt();
            mBitRate = mCommon.Config.FixBitRate(mBitRate);
            // MODO is offset by one, so a MODO of 0 gives 1 channel and 1 gives 2 channels.
            mChannels = mCommon.Config.IniRecorder.GetValue("CARD", "MODO").ToInt() + 1;

            LoggerFactory.Instance.AddLog(ENUM_LogType.INFO, "SHDJPro/InitDJProCommon(): " + mCommon.Config.IniRecorder.File + ", " + mFFMpegEXE + ", " + mFrequency.ToString() + ", " + mBitRate.ToString() + ", " + mChannels.ToString());
        }

        /// <summary>
        /// Returns false without writing when sender, message or TargetDir is missing or the folder
        /// does not exist. When the sender hides the body nothing is written, yet the message is
        /// still marked sent.
        /// </summary>
        bool ParseMessageText(ISource sender, IMessage message, out IMessage sentMessage)
        {
            bool result = false;
            sentMessage = null;

            if (sender == null) return result;
            if (message == null) return result;
            if (string.IsNullOrEmpty(TargetDir)) return result;

            try
            {
                if (Directory.Exists(TargetDir) == false) return result;

                if (sender.HideBody == false)
                {
                    string body = message.Body;
                    if (string.IsNullOrEmpty(body)) return result;
                    // BodyModified replaces the text only after Body has been checked as
                    // non-empty, so an empty Body is rejected even if a modified body exists.
                    if (string.IsNullOrEmpty(message.BodyModified) == false) body = message.BodyModified;

                    // Media filename with date DD-MM-YY.SMS
                    string fileNameSMS = Path.Combine(TargetDir, string.Format("{0:dd-MM-yy}", DateTime.Now) + ".SMS");

                    // Create new text line codifica dati
                    StringBuilder sb = new StringBuilder();
                    FileInfo fileSMS = new FileInfo(fileNameSMS);
                    // A new file starts with the "[STAT]" header and "N_SMS=1" ahead of the first
                    // line. For an existing file the counter is incremented in place before the
                    // new line is appended.
                    if (fileSMS.Exists == false)
                    {
                        sb.AppendLine("[STAT]");
                        sb.AppendLine("N_SMS=1");
                    }
                    else
                    {
                        ReplaceSmsCounterText(fileSMS);
                    }

                    // Sender sanization: remove comma from sender
                    if (sender.HideSender == false) sb.Append(message.Sender.Replace(',', ' ')).Append(",");
                    else sb.Append(",");
                    DateTime datetime = message.ReceivedDatetime;
                    if (IsLTC) datetime = message.ReceivedDatetime.ToLocalTime();
                    sb.Append(string.Format("{0:dd/MM/yy}", datetime)).Append(",");
                    sb.Append(string.Format("{0:HH:mm:ss}", datetime)).Append(",");
                    sb.AppendLine(body);

                    // APPEND WRITE (Codepage 1252 Western Europe, Codepage 850 Western Europ for MSDOS)
                    File.AppendAllText(fileSMS.FullName, sb.ToString(), Encoding.GetEncoding(_codePageEncoding));

                    fileSMS = null;
                }

                message.Sent = true;
                result = message.Sent;
            }
            catch
            {
                // Any I/O or encoding error yields false, and then the base handler is not called.
                result = false;
            }

            // Only a successful write hands over to the base ParseMessage, which sets sentMessage.
            if (result) return base.ParseMessage(sender, message, out sentMessage);
            else return result;
        }

        /// <summary>
        /// Increments the counter on the second line, for example "N_SMS=4" becomes "N_SMS=5", and
        /// rewrites the whole file. A missing header, a line that is not a number or any exception
        /// leaves the file untouched.
        /// </summary>
        void ReplaceSmsCounterText(FileInfo fi)
        {
            if (fi == null || fi.Exists == false) return;

            try
            {
                string[] lines = File.ReadAllLines(fi.FullName, Encoding.GetEncoding(_codePageEncoding));
                if (lines == null || lines.Length < 2) return;
                string line = lines[1];
                if (string.IsNullOrEmpty(line) || line.StartsWith("N_SMS") == false) return;
                string[] parts = line.Split(new char[] { '=' }, StringSplitOptions.RemoveEmptyEntries);
                // A value such as "N_SMS=" or one with a second '=' does not split into exactly
                // two parts and is skipped.
                if (parts == null || parts.Length != 2) return;
                int num_sms = 0;
                if (int.TryParse(parts[1], out num_sms) == false) return;
                num_sms++;
                lines[1] = "N_SMS=" + num_sms.ToString();
                File.WriteAllLines(fi.FullName, lines, Encoding.GetEncoding(_codePageEncoding));
                lines = null;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Parse Message Media
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="message"></param>
        /// <param name="sentMessage"></param>
        /// <returns></returns>
        bool ParseMessageMedia(ISource sender, IMessage message, out IMessage sentMessage)
        {
            sentMessage = null;
            bool result = false;
            int step = -1;

            try
            {
                if (MaxProcesses > 0)
                {
                    // Only background video conversions change the counter; once the limit is
                    // reached a warning box is shown and the message is rejected.
                    if (mNumOfProcesses >= MaxProcesses)
                    {
                        TelneRel.Forms.MessageBox.Show(TelneRel.Translator.Instance.T("Maximum number of operations exceeded."), Name, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        return result;
                    }
                }
                if (MediaEnabled == false) return result;

                step = 0;

                InitDJProCommon();

                // Sorgente
                string originFilename = message.Body;
                // Only while a debugger is attached, a fixed prefix is removed from the path
                // before the file is looked up.
                if (Debugger.IsAttached)
                {
                    if (originFilename.StartsWith(" Sample Vendor "))
                    {
                        originFilename = originFilename.Replace(" Sample Vendor ", "").Trim();
                    }
                }
                // Controlla che il file sorgente esista almeno
                if (File.Exists(originFilename) == false)
                {
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "SHDJPro/File not found: " + originFilename);
                    return result;
                }

                string clipFilename = string.Empty;
                string clipCommandLine;

                step = 1;

                // Carica la tabella
                mCommon.DataBaseManager.Table = mDestCAT.Table;
                mCommon.DataBaseManager.DataTable = mCommon.DataBaseManager.LoadTableToDataTable(mDestCAT.Table);

                if (mCommon.DataBaseManager.DataTable == null)
                {
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "SHDJPro/Cannot open destination table: " + mDestCAT.Table);
                    return result;
                }

                step = 2;

                // Audio Extension
                CheckAudioExt();
                // Video Extension
                CheckVideoPathExt();

                step = 3;

                // NewRow runs after CheckVideoPathExt, so the values set below go to the new row
                // rather than to the row that was read.
                mCommon.DataBaseManager.Action = TelneRel.Data.DbManager.DbAction.Insert;
                mCommon.DataBaseManager.NewRow();
                AudioTAGsDJPro audioTAGsDJPro = new AudioTAGsDJPro();

                // Codifica Audio
                audioTAGsDJPro.Code = mCommon.DataBaseManager.AssignNewCode(mCommon.DataBaseManager.Table);

                // Titolo Audio
                audioTAGsDJPro.Title = Path.GetFileNameWithoutExtension(originFilename);

                // Destination full filename
                audioTAGsDJPro.File = PathCombineUnique(mDestCAT.Path, audioTAGsDJPro.Code + mDestCATAudioExt);
                // The sender must be an IPlugin; otherwise the cast throws, the error is logged
                // with step 3 and false is returned.
                audioTAGsDJPro.Genre = ((IPlugin)sender).Name;
                if (AsVT) audioTAGsDJPro.VoiceTrack = "1";

                // Video
                bool copyToVideoPath = false;
                // A video source is kept as a clip only when its extension marks it as video,
                // visual radio is enabled and a clip field name is configured.
                if (DJProLibrary.AudioFunctions.HasVideoByExtension(originFilename))
                {
                    if (mVisualRadioEnabled)
                    {
                        if (string.IsNullOrEmpty(mVisualRadioFieldClip) == false) copyToVideoPath = true;
                    }
                }
                if (copyToVideoPath)
                    clipFilename = PathCombineUnique(mDestCATVideoPath, audioTAGsDJPro.Code + mDestCATVideoExt);
                else
                    clipFilename = string.Empty;

                step = 4;

                // Conversione

                if (DJProLibrary.AudioFunctions.HasVideoByExtension(originFilename)) // convert audio from video source file
                {
                    // The video is moved, not copied, into the video folder, replacing any file
                    // already at that path. ffmpeg then extracts the audio in the background
                    // without waiting, so the row is inserted while conversion may still be
                    // running.
                    if (copyToVideoPath)
                    {
                        DJProLibrary.DirectoryFunctions.CreateDirectorySafe(mDestCATVideoPath);
                        File.Delete(clipFilename);
                        File.Move(originFilename, clipFilename);
                        
                        if (NotConvert == false)
                        {
                            clipCommandLine = DJProLibrary.AudioFunctions.GetFFMpegCommandLine(clipFilename, audioTAGsDJPro.File, mFrequency, mChannels, mBitRate);
                            ConversionStarted();
                            Task task = TaskFunctions.RunProcessAsync(mFFMpegEXE, clipCommandLine, Hidden);
                            task.ContinueWith(t =>
                            {
                                ConversionCompleted();
                            });
                        }
                        else
                        {
                            // With NotConvert no process was started, so the decrement is balanced
                            // by the zero clamp in ConversionCompleted.
                            ConversionCompleted();
                        }
                    }
                    else
                    {
                        // A video source that cannot be stored as a clip is left in place and the
                        // message is rejected.
                        LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "SHDJPro/ParseMessageMedia: video clip not handled " + originFilename);
                        return result;
                    }
                }
                else // convert audio from audio file
                {
                    // Audio sources are converted synchronously, and the source is deleted only if
                    // the task ran to completion.
                    if (NotConvert == false)
                    {
                        clipCommandLine = DJProLibrary.AudioFunctions.GetFFMpegCommandLine(originFilename, audioTAGsDJPro.File, mFrequency, mChannels, mBitRate);
                        Task taskAudio = TaskFunctions.RunProcessAsync(mFFMpegEXE, clipCommandLine, Hidden);
                        taskAudio.Wait();
                        if (taskAudio.Status == TaskStatus.RanToCompletion) File.Delete(originFilename);
                    }
                    else
                    {
                        // Without conversion the destination keeps the source extension instead of
                        // the category one; the source is deleted only after the copy is found.
                        audioTAGsDJPro.File = PathCombineUnique(mDestCAT.Path, audioTAGsDJPro.Code + Path.GetExtension(originFilename));
                        if (File.Exists(originFilename))
                        {
                            File.Copy(originFilename, audioTAGsDJPro.File);
                            if (File.Exists(audioTAGsDJPro.File))
                            {
                                File.Delete(originFilename);
                            }
                            else LoggerFactory.Instance.AddLog(ENUM_LogType.INFO, "SHDJPro/ParseMessageMedia: dest file not found " + audioTAGsDJPro.File);
                        }
                        else LoggerFactory.Instance.AddLog(ENUM_LogType.INFO, "SHDJPro/ParseMessageMedia: source file not found " + originFilename);
                    }
                }

                step = 5;

                // Attesa del file
                TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1000);
                DJProLibrary.AudioTAGs audio = new DJProLibrary.AudioTAGs();
                TagLib.File file = DJProLibrary.AudioFunctions.TagLibFileCreate(audioTAGsDJPro.File);
                audio = audio.GetAudioTAGsFromTagLibFile(file);
                if (audio != null) audioTAGsDJPro.Duration = audio.Duration;

                step = 6;

                // AUDIO-TAGs e DATIAUX
                result = mCommon.DataBaseManager.SetMultipleValue(audioTAGsDJPro);
                if (result == false) LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "SHDJPro/Error during DataBaseManager.SetMultipleValue()");

                // Add tabella database
                if (copyToVideoPath)
                {
                    // The clip path is written to the configured visual radio field as an extra
                    // field in the same insert.
                    Dictionary<string, string> fieldsAux = new Dictionary<string, string>();
                    fieldsAux.Add(mVisualRadioFieldClip, clipFilename);
                    result = mCommon.DataBaseManager.Execute(fieldsAux);
                }
                else
                    result = mCommon.DataBaseManager.Execute();

                if (result == false) LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "SHDJPro/Error during DataBaseManager.Execute()");

                // Marks the message as sent only when the insert succeeded; a true result then
                // goes to the base handler.
                message.Sent = result;
            }
            catch (Exception ex)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "SHDJPro/ParseMessageMedia: Step = " + step.ToString() + ", Error = " + ex.Message);

                result = false;
            }

            if (result) return base.ParseMessage(sender, message, out sentMessage);
            return result;
        }

        /// <summary>
        /// Check extension
        /// </summary>
        private void CheckAudioExt()
        {
            mDestCATAudioExt = mDestCAT.Extension;
            if (string.IsNullOrEmpty(mDestCATAudioExt))
            {
                mDestCATAudioExt = DJProLibrary.AudioFunctions.GetAudioExtensionDefault(mCommon.Config.IniJingle);
            }
        }

        /// <summary>
        /// Takes the folder and extension from the clip field of the first row in the table, for
        /// example a clip at V:\clips\12.mov gives V:\clips and .mov. Without one, it falls back to
        /// the category folder and ".mp4".
        /// </summary>
        private void CheckVideoPathExt()
        {
            if (!string.IsNullOrEmpty(mDestCATVideoPath) && !string.IsNullOrEmpty(mDestCATVideoExt)) return;

            string videoFileName = "";

            if (mCommon.DataBaseManager.DataTable.Rows.Count > 0)
            {
                mCommon.DataBaseManager.CurrentRow = mCommon.DataBaseManager.DataTable.Rows[0];
                videoFileName = mCommon.DataBaseManager.GetValue(mVisualRadioFieldClip);
            }
            if (!string.IsNullOrEmpty(videoFileName))
            {
                mDestCATVideoPath = Path.GetDirectoryName(videoFileName);
                mDestCATVideoExt = Path.GetExtension(videoFileName);
            }

            if (string.IsNullOrEmpty(mDestCATVideoPath)) mDestCATVideoPath = mDestCAT.Path;
            if (string.IsNullOrEmpty(mDestCATVideoExt)) mDestCATVideoExt = ".mp4";
        }

        /// <summary>
        /// Counts one background conversion as started; paired with ConversionCompleted.
        /// </summary>
        private void ConversionStarted()
        {
            mNumOfProcesses++;
        }

        private void ConversionCompleted()
        {
            mNumOfProcesses--;
            // Clamps at zero so a completion without a matching start cannot drive the count
            // negative.
            if (mNumOfProcesses < 0) mNumOfProcesses = 0;
        }

        /// <summary>
        /// Returns path1\path2 when free; otherwise tries name_1.ext, name_2.ext and so on until a
        /// name is unused. For example, 12.mp3 is taken, so 12_1.mp3 is tried.
        /// </summary>
        string PathCombineUnique(string path1, string path2)
        {
            string result = Path.Combine(path1, path2);
            if (File.Exists(result) == false) return result;

            string fileName = Path.GetFileNameWithoutExtension(result);
            string ext = Path.GetExtension(result);
            int num = 1;
            do
            {
                result = Path.Combine(path1, fileName + "_" + num.ToString() + ext);
                if (File.Exists(result) == false) break;
                num++;
            }
            while (true);
            return result;
        }

        #endregion

        #region STATIC

        /// <summary>
        /// Fills a combo box with the DJPro tables found under radioPath and selects the given
        /// table, using a temporary Common that is not kept. The list is cleared even when no path
        /// is given.
        /// </summary>
        public static void FillDJProTables(ComboBox cmb, string radioPath, string table)
        {
            if (cmb == null) return;
            cmb.Items.Clear();

            if (string.IsNullOrEmpty(radioPath)) return;

            Common dc = new Common();
            dc.InitCommon(null, "", radioPath);
            DataHelper h = new DataHelper(dc);
            h.LoadControlTypeCode(cmb);
            h.SetComboTypeCode(cmb, table);

            h = null;
            dc = null;
        }

        #endregion
    }
}

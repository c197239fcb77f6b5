/*
 * Plugin for an updater framework that updates an ESP32-based serial device. Execute maps each
 * update phase to a step: version checks go to CheckVersionInfo, download and extraction use
 * base-class helpers, and UpdateFirmware flashes the extracted images by running esptool as a
 * child process. CheckVersionInfo fills LocalVersionInfo from version.json inside the downloaded
 * archive, or RemoteVersionInfo from the remote archive's size and a '>'-separated version text.
 * Progress and errors, including each line the flashing tool prints, are reported by setting
 * fields on the shared _deviceMessage and calling DeviceActivityStatusChanged. DownloadUpdates has
 * to run before CheckFirmwareVersionInfo and ExtractContent, because both read DownloadFilePath.
 * ExtractContent has to run before UpdateFirmware, which expects the images in UpdatesPath.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using UpdaterLibrary;
using UpdaterLibrary.Config;

namespace CysaLin
{
    [DevicePlugin]
    public class CysaLinSd : Device
    {
        /// <summary>
        /// Supplies the COM port for the esptool command line. The Config setter casts with "as",
        /// so assigning any other config type leaves this null, and the UpdateFirmware phase then
        /// returns false.
        /// </summary>
        private RS232Config config;
        /// <summary>
        /// Name of the single entry pulled out of the archive into the temp folder and deserialized
        /// as the local firmware version.
        /// </summary>
        private string updateVersionFilename = "version.json";
        ManualResetEvent mre = new ManualResetEvent(false);

        public override string Name => "CysaLin";
        public override string DisplayName => "CysaLin SD";

        public override IConfig Config { get => config; set => config = value as RS232Config; }

        public override string UpdatesPath { get; set; }

        public override byte[] Picture { get; set; }

        /// <summary>
        /// Passed to both extractions: the full one into UpdatesPath and the version-file-only one
        /// into the temp folder.
        /// </summary>
        protected override string ArchivePassword => "ARCHIVE_PASSWORD_PLACEHOLDER";

        protected override int RebootWaitingMsec { get; set; }
        protected override int CheckUpdateTimeoutMsec { get; set; }

        private class Maincolor
        {
            public int r { get; set; }
            public int g { get; set; }
            public int b { get; set; }
        }

        private class CysaLinStatus
        {
            public string machinename { get; set; }
            public string version { get; set; }
            public int mode { get; set; }
            public Maincolor maincolor { get; set; }
        }

        private class PacketEnd
        {
            public int type { get; set; }
        }

        private class PacketStart
        {
            public int type { get; set; }
            public int versionMajor { get; set; }
            public int versionMinor { get; set; }
            public int versionRevision { get; set; }
            public int packets { get; set; }
            public int size { get; set; }
            public int crc { get; set; }
        }

        private class PacketChunk
        {
            public int type { get; set; }
            public int idx { get; set; }
            public int crc { get; set; }
            public string data { get; set; }
            public int len { get; set; }
        }

        /// <summary>
        /// Execute returns false when _deviceMessage is null, so it is created here before anything
        /// else. Both wait times default to 500 ms.
        /// </summary>
        public CysaLinSd() : base()
        {
            this._deviceMessage = new CysaLinSdMessage();
            this.config = new RS232Config();
            RebootWaitingMsec = 500;
            CheckUpdateTimeoutMsec = 500;
            LoadPicture();
        }

        public override void Close()
        {

        }

        /// <summary>
        /// Saves the embedded image back in its own raw format, so Picture holds encoded image
        /// bytes rather than pixel data.
        /// </summary>
        private void LoadPicture()
        {
            using (var ms = new MemoryStream())
            {
                Properties.ResourceFile.GalmeTia.Save(ms, Properties.ResourceFile.GalmeTia.RawFormat);
                Picture = ms.ToArray();
            }
        }

        /// <summary>
        /// Returns true for phases that only clear or report state. For an unknown phase it reports
        /// "Phase not supported" and returns false. Each working phase returns the result of the
        /// helper it calls.
        /// </summary>
        public override bool Execute(DeviceUpdateOperationPhases phases)
        {
            SerialPort sp = new SerialPort();
            if (this._deviceMessage == null) return false;
            switch (phases)
            {
                case DeviceUpdateOperationPhases.None:
                    return true;
                case DeviceUpdateOperationPhases.CheckUpdateStopped:
                    this._deviceMessage.Clear();
                    return true;

                // The information message is sent before Clear resets the message.
                // CheckVersionInfo itself does nothing for this phase and returns true.
                case DeviceUpdateOperationPhases.CheckVersion:
                    this._deviceMessage.MessageType = DeviceMessageType.Information;
                    this._deviceMessage.LogMessage = "Checking device version ...";
                    DeviceActivityStatusChanged(this._deviceMessage);
                    this._deviceMessage.Clear();
                    return CheckVersionInfo(phases);
                case DeviceUpdateOperationPhases.CheckFirmwareVersionInfo:
                    this._deviceMessage.Clear();
                    return CheckVersionInfo(phases);
                case DeviceUpdateOperationPhases.CheckRemoteFirmwareVersionInfo:
                    this._deviceMessage.Clear();
                    return CheckVersionInfo(phases);
                case DeviceUpdateOperationPhases.DownloadUpdates:
                    this._deviceMessage.Clear();
                    // The path is concatenated directly after URIFirmwareAxel with no separator.
                    // With Name "CysaLin" it becomes URIFirmwareAxel + "CysaLin/CysaLin" +
                    // FileExtension. CheckRemoteFirmwareVersionInfo builds the same address for
                    // its size check.
                    return  DownloadFirmwareUpdate(new Uri($"{URIFirmwareAxel}{String.Join("/", this.Name, this.Name + FileExtension)}"));
                case DeviceUpdateOperationPhases.ExtractContent:
                    this._deviceMessage.Clear();
                    // The empty filter extracts the whole archive into UpdatesPath, which is where
                    // UpdateFirmware looks for the images and esptool.exe.
                    return ExtractZipContent(DownloadFilePath, ArchivePassword, UpdatesPath, String.Empty);
                case DeviceUpdateOperationPhases.ExtractContentStarted:
                    this._deviceMessage.Clear();
                    return true;
                case DeviceUpdateOperationPhases.UpdateFirmware:
                    // Only the text is reset here, not the message type. A null config, for
                    // example after assigning a non-RS232 config, fails the phase before any file
                    // is checked.
                    this._deviceMessage.LogMessage = string.Empty;
                    if (this.config == null) return false;
                    return UpdateFirmware();
                case DeviceUpdateOperationPhases.UpdateFirmwareStarted:
                    this._deviceMessage.MessageType = DeviceMessageType.Information;
                    // Only reports that the device is rebooting and returns true; there is no wait
                    // or check here.
                    this._deviceMessage.LogMessage = "Waiting for device to reboot ...";
                    DeviceActivityStatusChanged(this._deviceMessage);
                    return true;
                default:
                    this._deviceMessage.MessageType = DeviceMessageType.Error;
                    this._deviceMessage.LogMessage = "Phase not supported";
                    DeviceActivityStatusChanged(this._deviceMessage);
                    return false;
            }
        }

        void Sp_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            SerialPort sp = sender as SerialPort;
            while(true)
            {
                var length = sp.BytesToRead;

                if (length == 0)
                {
                    System.Threading.Thread.Sleep(200);
                    continue;
                }
                this._deviceMessage.MessageType = DeviceMessageType.Information;
                this._deviceMessage.LogMessage = "SERIAL: " + sp.ReadExisting();
                System.Console.WriteLine(this._deviceMessage.LogMessage);
                DeviceActivityStatusChanged(this._deviceMessage);
                if (this._deviceMessage.LogMessage.Contains("Setting version"))
                {

                }
            }
        }

        /// <summary>
        /// Checks the six required files in a fixed order: bootloader, esptool, storage, partition
        /// table, OTA data, program. The first missing file is reported and returns false, so at
        /// most one error is shown per call. Then it runs esptool to write every image in a single
        /// write_flash command and returns true only if the tool exits with code 0.
        /// </summary>
        private bool UpdateFirmware()
        {
            _deviceMessage.Clear();
            var firmwareFilename = Path.Combine(UpdatesPath, "storage.bin");
            var firmwarePartition = Path.Combine(UpdatesPath, "partition-table.bin");
            var firmwareOta = Path.Combine(UpdatesPath, "ota_data_initial.bin");
            var firmwareBootloader = Path.Combine(UpdatesPath, "bootloader.bin");
            var firmwareProgram = Path.Combine(UpdatesPath, "CysaLin.bin");
            var espToolFilename = Path.Combine(UpdatesPath, "esptool.exe");

            if (!File.Exists(firmwareBootloader))
            {
                _deviceMessage.MessageType = DeviceMessageType.Error;
                _deviceMessage.LogMessage = "Bootloader file not found!";
                DeviceActivityStatusChanged(_deviceMessage);
                return false;
            }

            if (!File.Exists(espToolFilename))
            {
                _deviceMessage.MessageType = DeviceMessageType.Error;
                _deviceMessage.LogMessage = "ESPTool not found file not found!";
                DeviceActivityStatusChanged(_deviceMessage);
                return false;
            }


            if (!File.Exists(firmwareFilename))
            {
                _deviceMessage.MessageType = DeviceMessageType.Error;
                _deviceMessage.LogMessage = "Storage file not found!";
                DeviceActivityStatusChanged(_deviceMessage);
                return false;
            }


            if (!File.Exists(firmwarePartition))
            {
                _deviceMessage.MessageType = DeviceMessageType.Error;
                _deviceMessage.LogMessage = "PartitionTable file not found!";
                DeviceActivityStatusChanged(_deviceMessage);
                return false;
            }

            if (!File.Exists(firmwareOta))
            {
                _deviceMessage.MessageType = DeviceMessageType.Error;
                _deviceMessage.LogMessage = "OTA file not found!";
                DeviceActivityStatusChanged(_deviceMessage);
                return false;
            }

            if (!File.Exists(firmwareProgram))
            {
                _deviceMessage.MessageType = DeviceMessageType.Error;
                _deviceMessage.LogMessage = "Firmware file not found!";
                DeviceActivityStatusChanged(_deviceMessage);
                return false;
            }

            // Each image is paired with its flash address: partition table at 0x8000, OTA data at
            // 0x9000, bootloader at 0x1000, program at 0x10000, storage at 0x490000. Quotes are
            // removed from the COM port so it stays inside its own quotes. If COMPort is null,
            // nothing is appended and the argument becomes -p "".
            var arguments = new System.Text.StringBuilder();
            arguments.Append("--chip esp32 ");
            arguments.Append("-p ").Append("\"").Append(config.COMPort?.Replace("\"", string.Empty)).Append("\" ");
            arguments.Append("--before=default_reset ");
            arguments.Append("--after=hard_reset write_flash --flash_mode dio --flash_freq 40m --flash_size 8MB ");
            arguments.Append("0x8000 ").Append("\"").Append(firmwarePartition).Append("\" ");
            arguments.Append("0x9000 ").Append("\"").Append(firmwareOta).Append("\" ");
            arguments.Append("0x1000 ").Append("\"").Append(firmwareBootloader).Append("\" ");
            arguments.Append("0x10000 ").Append("\"").Append(firmwareProgram).Append("\" ");
            arguments.Append("0x490000 ").Append("\"").Append(firmwareFilename).Append("\" ");
            Process firmwareUploadingProc = new Process();
            firmwareUploadingProc.StartInfo.FileName = espToolFilename;
            // Trim drops the trailing space left by the last appended argument.
            firmwareUploadingProc.StartInfo.Arguments = arguments.ToString().Trim();
            // UseShellExecute must be false for .NET to allow redirecting the child's output.
            firmwareUploadingProc.StartInfo.UseShellExecute = false;
            firmwareUploadingProc.StartInfo.CreateNoWindow = true;
            firmwareUploadingProc.StartInfo.RedirectStandardOutput = true;
            firmwareUploadingProc.OutputDataReceived += OutputHandler;
            firmwareUploadingProc.StartInfo.RedirectStandardInput = true;
            firmwareUploadingProc.Start();
            // Asynchronous line reading must start after Start. The parameterless WaitForExit
            // blocks with no timeout until the tool exits, and also waits for the redirected
            // output events to drain before ExitCode is read.
            firmwareUploadingProc.BeginOutputReadLine();
            firmwareUploadingProc.WaitForExit();
            var exitCode = firmwareUploadingProc.ExitCode;
            firmwareUploadingProc.Close();
            firmwareUploadingProc.OutputDataReceived -= OutputHandler;
            return exitCode == 0;
        }

        /// <summary>
        /// Forwards each esptool output line as an information message. When the output stream
        /// ends, Data is null and ToString throws. The empty catch turns that final event, and any
        /// error from the status callback, into no message.
        /// </summary>
        void OutputHandler(object sendingProcess, DataReceivedEventArgs outLine)
        {
            try
            {
                this._deviceMessage.MessageType = DeviceMessageType.Information;
                this._deviceMessage.LogMessage = outLine.Data.ToString();
                DeviceActivityStatusChanged(this._deviceMessage);
            }
            catch { }
        }

        /// <summary>
        /// Chooses the work by phase and returns false unless that phase's checks succeed.
        /// CheckVersion returns true, and any other phase leaves ret false.
        /// </summary>
        protected override bool CheckVersionInfo(DeviceUpdateOperationPhases phases)
        {
            var ret = false;
            if (phases == DeviceUpdateOperationPhases.CheckFirmwareVersionInfo)
            {
                if (this._deviceMessage == null) return ret;
                bool extractdone = false;
                // Scratch folder under UpdatesPath. It is emptied whenever a local check fails
                // after the archive has been located.
                var tempfolder = Path.Combine(this.UpdatesPath, "temp");
                FileInfo fileInfo = new FileInfo(DownloadFilePath);
                if (!fileInfo.Exists)
                {
                    this._deviceMessage.MessageType = DeviceMessageType.Error;
                    this._deviceMessage.LogMessage = $"Firmware file inconsistent, no {fileInfo.FullName} file available";
                    DeviceActivityStatusChanged(this._deviceMessage);
                    Utility.DeleteAllFilesInFolder(tempfolder);
                    return ret;
                }
                // Takes the archive's LastWriteTime, which is local time, and its length in bytes.
                // Both are stored in LocalVersionInfo, not values from inside the archive.
                var lastWriteTimeUtc = fileInfo.LastWriteTime;
                var length = fileInfo.Length;
                // Extracts only the version file. A failed extraction returns false without a
                // message of its own here.
                extractdone = ExtractZipContent(fileInfo.FullName, this.ArchivePassword, tempfolder, this.updateVersionFilename);
                if (!extractdone) return ret;
                var versionFileName = new FileInfo(Path.Combine(tempfolder, this.updateVersionFilename));
                if (!versionFileName.Exists)
                {
                    this._deviceMessage.MessageType = DeviceMessageType.Error;
                    this._deviceMessage.LogMessage = $"Firmware file inconsistent, no {this.updateVersionFilename} file available";
                    DeviceActivityStatusChanged(this._deviceMessage);
                    Utility.DeleteAllFilesInFolder(tempfolder);
                    return ret;
                }

                var firmwarePath = Path.Combine(tempfolder, this.updateVersionFilename);
                CysaLinSdFirmwareVersion firmwareversion = JSONUtility<CysaLinSdFirmwareVersion>.DeserializeFromFilename(firmwarePath);
                // The decision is made by the base class. On rejection, the message shows the
                // product name read from the file, or "Checking..." when deserialization produced
                // null.
                ret = base.CheckFirmwareFile(firmwareversion);
                if (!ret)
                {
                    this._deviceMessage.MessageType = DeviceMessageType.Error;
                    this._deviceMessage.LogMessage = $"Bad product firmware, you are trying to install firmware of product {(firmwareversion == null ? "Checking..." : firmwareversion.Name)} in {this.Name}";
                    DeviceActivityStatusChanged(this._deviceMessage);
                    Utility.DeleteAllFilesInFolder(tempfolder);
                    return ret;
                }
                // Built only after the base check passes. The temp folder is left in place on
                // success.
                LocalVersionInfo = new VersionInfo(firmwareversion.Name, firmwareversion.Version, length, lastWriteTimeUtc);
            }
            else if (phases == DeviceUpdateOperationPhases.CheckRemoteFirmwareVersionInfo)
            {
                if (this._deviceMessage == null) return ret;
                this._deviceMessage.MessageType = DeviceMessageType.Information;
                this._deviceMessage.LogMessage = "Check remote last firmware available...";
                DeviceActivityStatusChanged(this._deviceMessage);
                try
                {
                    // Same archive address as the DownloadUpdates phase. Only the response's
                    // ContentLength is kept.
                    Uri uri = new Uri($"{URIFirmwareAxel}{String.Join("/", Name, Name + FileExtension)}");
                    long fileSize = 0;
                    // get file info of the firmware
                    HttpWebRequest req = (HttpWebRequest)WebRequest.Create(uri);
                    req.Method = "GET";
                    using (WebResponse resp = req.GetResponse())
                    {
                        // ContentLength is -1 when the server sends no length, so that case also
                        // fails the size check below.
                        fileSize = resp.ContentLength;
                    }
                    if (fileSize <= 0)
                    {
                        this._deviceMessage.MessageType = DeviceMessageType.Error;
                        this._deviceMessage.LogMessage = $"Remote update file size is 0";
                        DeviceActivityStatusChanged(this._deviceMessage);
                        return ret;
                    }
                    // get version string of firmware
                    uri = new Uri(String.Join("/", URIFirmwareAxel, Name, "Ver-" + Name + ".txt"));
                    req = (HttpWebRequest)WebRequest.Create(uri);
                    req.Method = "GET";
                    StringBuilder data = new StringBuilder();
                    using (WebResponse resp = req.GetResponse())
                    {
                        using (Stream stream = resp.GetResponseStream())
                        {
                            using (StreamReader sr = new StreamReader(stream))
                            {
                                data.Append(sr.ReadToEnd());
                            }
                        }
                    }
                    if (data.Length <= 0)
                    {
                        this._deviceMessage.MessageType = DeviceMessageType.Error;
                        this._deviceMessage.LogMessage = $"Remote file version is null or empty";
                        DeviceActivityStatusChanged(this._deviceMessage);
                        return ret;
                    }
                    // The expected text is three '>'-separated fields: file name, version, and a
                    // 13-character timestamp shaped like YYYYMMDDxHHMM. Because empty entries are
                    // removed, doubled or trailing separators do not add fields. Any other field
                    // count, or a third field of another length after trimming, is rejected.
                    string[] stringsplit = data.ToString().Split(new Char[] { '>' }, StringSplitOptions.RemoveEmptyEntries);
                    if (stringsplit == null || stringsplit.Length != 3 || stringsplit[2].Trim().Length != 13)
                    {
                        this._deviceMessage.MessageType = DeviceMessageType.Error;
                        this._deviceMessage.LogMessage = $"Remote file version is not well formatted";
                        DeviceActivityStatusChanged(this._deviceMessage);
                        return ret;
                    }
                    // The first field loses its extension, so "CysaLin.zip" becomes "CysaLin".
                    var name = Path.GetFileNameWithoutExtension(stringsplit[0].Trim());
                    var version = stringsplit[1].Trim();
                    var lastmodified = stringsplit[2].Trim();
                    // The character at index 8 of the timestamp is skipped, and seconds are always
                    // 0. Non-digit text makes Convert.ToInt32 throw, and out-of-range parts make
                    // the DateTime constructor throw. Both land in the catch below, which returns
                    // false.
                    DateTime wtime = new DateTime(
                        Convert.ToInt32(lastmodified.Substring(0, 4)), // year
                        Convert.ToInt32(lastmodified.Substring(4, 2)), // month
                        Convert.ToInt32(lastmodified.Substring(6, 2)), // day
                        Convert.ToInt32(lastmodified.Substring(9, 2)), // hour
                        Convert.ToInt32(lastmodified.Substring(11, 2)), // min
                        0 // sec
                    );

                    RemoteVersionInfo = new VersionInfo(name, version, fileSize, wtime);
                    // A constructor result is never null, so reaching this line sets ret to true.
                    ret = RemoteVersionInfo != null;
                }
                catch (Exception ex)
                {
                    // Network failures from GetResponse, a malformed URI and timestamp parse
                    // errors all end here. The exception text is reported as an error and ret
                    // stays false.
                    this._deviceMessage.MessageType = DeviceMessageType.Error;
                    this._deviceMessage.LogMessage = ex.Message;
                    DeviceActivityStatusChanged(this._deviceMessage);
                }
            }
            else if (phases == DeviceUpdateOperationPhases.CheckVersion)
            {
                // No device communication happens for this phase; it always succeeds.
                ret = true;
            }

            return ret;
        }
    }
}

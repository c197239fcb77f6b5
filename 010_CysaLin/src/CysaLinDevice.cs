/*
 * Implements a firmware-update plugin that the updater drives through Execute, one phase at a
 * time. All phases share one device message, which each phase clears or refills and reports
 * through DeviceActivityStatusChanged. The version phases fill LocalVersionInfo from the
 * downloaded archive's version.json, RemoteVersionInfo from a size probe and a '>'-separated text
 * file on the firmware server, and DeviceVersionInfo from the device's getstatus HTTP endpoint.
 * The download and extract phases place the archive and its contents under UpdatesPath. The
 * firmware phase then reads CysaLin.bin from there and posts it to the device as JSON: a start
 * packet, numbered 1 KB hex chunks with retries, and an end packet. It parses LocalVersionInfo, so
 * that property must already be set, as the local version phase does.
 */
using GalvoRo.Extensions;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Http;
using System.Text;
using UpdaterLibrary;
using UpdaterLibrary.Config;

namespace CysaLin
{
    /// <summary>
    /// Progress and errors are reported only through the shared _deviceMessage object, so whatever
    /// one phase sets stays visible until the next phase clears or overwrites it.
    /// </summary>
    [DevicePlugin]
    public class CysaLinDevice : Device, IPulsar
    {
        public string SearchName { get => @"galmetia"; }

        public override string Name { get => @"CysaLin"; }
        public override string DisplayName { get => @"CysaLin"; }

        private IPConfig config;
        /// <summary>
        /// The value is stored only when it is an IPConfig; any other type leaves config null, and
        /// the UpdateFirmware phase then returns false.
        /// </summary>
        public override IConfig Config { get => config; set => config = value as IPConfig; }

        public override string UpdatesPath { get; set; }

        public override byte[] Picture { get; set; }

        protected override string ArchivePassword { get => @"<archive-password>"; }
        protected override int RebootWaitingMsec { get; set; }
        protected override int CheckUpdateTimeoutMsec { get; set; }

        public CysaLinDevice()
        {
            // Execute returns false for every phase while this is null, so it is created before
            // anything else.
            _deviceMessage = new CysaLinDeviceMessage();

            config = new IPConfig();


            RebootWaitingMsec = 500;
            CheckUpdateTimeoutMsec = 500;

            LoadPicture();
        }

        public override void Close()
        {
        }

        private void LoadPicture()
        {
            using (MemoryStream ms = new MemoryStream())
            {
                // Writes the embedded image in its own raw format and keeps the resulting bytes as
                // Picture.
                CysaLin.Properties.ResourceFile.GalmeTia.Save(ms, CysaLin.Properties.ResourceFile.GalmeTia.RawFormat);

                this.Picture = ms.ToArray();
            }
        }

        /// <summary>
        /// Runs one updater phase and returns whether it succeeded; phases that only need a reset
        /// clear the message and return true.
        /// </summary>
        public override bool Execute(DeviceUpdateOperationPhases phases)
        {
            if (_deviceMessage == null)
                return false;

            switch (phases)
            {
                // Unlike the other phases, UpdateRequest does not clear the message.
                case DeviceUpdateOperationPhases.UpdateRequest:

                    return true;

                case DeviceUpdateOperationPhases.BeginUpdate:
                    _deviceMessage.Clear();
                    return true;

                case DeviceUpdateOperationPhases.LocalVersionInfo:

                    _deviceMessage.Clear();
                    return CheckVersionInfo(DeviceUpdateOperationPhases.LocalVersionInfo);

                case DeviceUpdateOperationPhases.DeviceVersionInfo:

                    _deviceMessage.Clear();
                    return CheckVersionInfo(DeviceUpdateOperationPhases.DeviceVersionInfo);

                case DeviceUpdateOperationPhases.RemoteVersionInfo:

                    _deviceMessage.Clear();
                    return CheckVersionInfo(DeviceUpdateOperationPhases.RemoteVersionInfo);

                case DeviceUpdateOperationPhases.DownloadUpdate:
                    _deviceMessage.Clear();
                    // The archive URL is built by appending Name, a slash, Name and FileExtension
                    // to URIFirmwareAxel with no separator before them, so the base must end with
                    // its own separator. The remote version phase probes the same URL.
                    return DownloadFirmwareUpdate(new Uri(this.URIFirmwareAxel + String.Join("/", Name, Name + this.FileExtension)));

                case DeviceUpdateOperationPhases.ExtractUpdate:
                    _deviceMessage.Clear();

                    // Extracts into UpdatesPath itself with an empty entry name, unlike the
                    // version-only extraction into UpdatesPath\temp in the local version phase;
                    // UpdateFirmware later expects CysaLin.bin at this location.
                    return ExtractZipContent(this.DownloadFilePath, this.ArchivePassword, UpdatesPath, string.Empty);

                case DeviceUpdateOperationPhases.CheckUpdate:
                    _deviceMessage.Clear();

                    return true;

                case DeviceUpdateOperationPhases.UpdateFirmware:
                    // Only the log text is reset here; the message type from the previous phase
                    // stays until UpdateFirmware calls Clear.
                    _deviceMessage.LogMessage = string.Empty;
                    if (config == null)
                        return false;

                    return UpdateFirmware(config.IPAddress);

                case DeviceUpdateOperationPhases.EndUpdate:
                    _deviceMessage.LogMessage = string.Empty;

                    return true;
            }

            // Reached only for phase values that none of the cases above handle.
            _deviceMessage.MessageType = DeviceMessageType.Error;
            _deviceMessage.LogMessage = "Phase not supported";
            DeviceActivityStatusChanged(_deviceMessage);

            return false;
        }

        private bool UpdateFirmware(string iPAddress)
        {
            _deviceMessage.Clear();

            // The image is expected where the ExtractUpdate phase unpacked the archive.
            string updateFilename = System.IO.Path.Combine(UpdatesPath, "CysaLin.bin");
            if (!System.IO.File.Exists(updateFilename))
            {
                _deviceMessage.MessageType = DeviceMessageType.Error;
                _deviceMessage.LogMessage = @"Binary file not found!";
                DeviceActivityStatusChanged(_deviceMessage);

                return false;
            }

            byte[] data = System.IO.File.ReadAllBytes(updateFilename);
            List<byte[]> chunks = data.Slices(1024).ToList(); // chunk size is 1K for CysaLin OTA API
            int iTotal = chunks.Count;

            // Version.Parse throws on text that is not a dotted version; for a two-part value such
            // as 1.2, Build is -1, and -1 is sent as versionRevision.
            Version v = Version.Parse(this.LocalVersionInfo.Version);
            string jsonData;
            // Type 1 announces the transfer with the version parts, the chunk count, the total
            // byte size and a CRC8 over the whole image.
            PacketStart pkt = new PacketStart() { type = 1, versionMajor = v.Major, versionMinor = v.Minor, versionRevision = v.Build, packets = chunks.Count, size = data.Length, crc = data.CRC8() };
            jsonData = JSONUtility<PacketStart>.Serialize(pkt);
            _deviceMessage.MessageType = DeviceMessageType.Info;
            _deviceMessage.LogMessage = @"Sending starting packet...";
            DeviceActivityStatusChanged(_deviceMessage);

            // Starting packet
            StringContent content = new StringContent(jsonData, Encoding.UTF8, "application/json");
            // The device address comes from config, and the start, chunk and end packets all go to
            // this same endpoint.
            string url = @"http://" + this.config.IPAddress + @"/api/v1/system/updateFirmware";
            using (HttpClient client = new HttpClient())
            {
                // The call blocks until the device answers; HTTP exceptions are not caught here,
                // so a failed start packet propagates out of Execute.
                HttpResponseMessage response = client.PostAsync(url, content).GetAwaiter().GetResult();

                string responseContent = response.Content.ReadAsStringAsync().Result;

                Response resp = JSONUtility<Response>.Deserialize(responseContent);
                // A nonzero ret in the JSON reply is treated as a refusal and aborts the update
                // before any chunk is sent.
                if (resp.ret != 0)
                {
                    _deviceMessage.MessageType = DeviceMessageType.Error;
                    _deviceMessage.LogMessage = @"Unable to send starting packet...";
                    DeviceActivityStatusChanged(_deviceMessage);

                    return false;
                }

                Console.WriteLine(responseContent);
            }

            System.Threading.Thread.Sleep(100);

            bool bSent = false;
            int retry = 0;
            // Sending chunks of data
            for (int i = 0; i < iTotal; i++)
            {            
                // Each chunk gets its own retry count, so failures on earlier chunks do not reduce
                // the attempts left for later ones.
                retry = 0;
                while (true)
                {
                    _deviceMessage.MessageType = DeviceMessageType.Info;
                    // The percentage uses integer division on the chunk being sent; for example,
                    // chunk 1 of 3 shows 33%, and the last chunk shows 100%.
                    _deviceMessage.LogMessage = String.Format(@"Sending chunk {0} of {1}	{2}%. Retry: {3}", i + 1, iTotal, (100 * (i + 1)) / iTotal, retry + 1);
                    DeviceActivityStatusChanged(_deviceMessage);

                    // This check runs before sending, so a chunk gets at most four attempts (retry
                    // 0 to 3). The fifth pass reports Retry: 5 and aborts the whole update without
                    // sending an end packet.
                    if (retry >= 4)
                    {
                        _deviceMessage.MessageType = DeviceMessageType.Error;
                        _deviceMessage.LogMessage = String.Format(@"Error sending chunk {0} of {1}	{2}%. Retry: {3}", i + 1, iTotal, (100 * (i + 1)) / iTotal, retry + 1);
                        DeviceActivityStatusChanged(_deviceMessage);
                        return false;
                    }

                    try
                    {
                        bSent = sendChunk(chunks[i], i, iTotal);
                    }
                    catch (Exception ex) when (ex is HttpRequestException || ex is System.Threading.Tasks.TaskCanceledException || ex is AggregateException)
                    {
                        // Only these network and timeout exceptions count as a failed attempt; any
                        // other exception escapes both the loop and the method.
                        bSent = false;
                    }

                    if (bSent)
                        break;

                    retry++;                    
                    // Waits 200 ms before resending the same chunk.
                    System.Threading.Thread.Sleep(200);
                }

            }

            _deviceMessage.MessageType = DeviceMessageType.Info;
            _deviceMessage.LogMessage = @"Sending end packet...";
            DeviceActivityStatusChanged(_deviceMessage);

            System.Threading.Thread.Sleep(100);
            // Ending packet
            jsonData = JSONUtility<PacketStart>.Serialize(new PacketStart() { type = 3 });
            content = new StringContent(jsonData, Encoding.UTF8, "application/json");
            url = @"http://" + this.config.IPAddress + @"/api/v1/system/updateFirmware";
            using (HttpClient client = new HttpClient())
            {
                HttpResponseMessage response = client.PostAsync(url, content).GetAwaiter().GetResult();

                string responseContent = response.Content.ReadAsStringAsync().Result;

                Response resp = JSONUtility<Response>.Deserialize(responseContent);
                if (resp.ret != 0)
                {
                    _deviceMessage.MessageType = DeviceMessageType.Error;
                    _deviceMessage.LogMessage = @"Unable to send end packet";
                    DeviceActivityStatusChanged(_deviceMessage);

                    return false;
                }
            }

            return true;

        }

        /// <summary>
        /// Posts one type 2 packet and reports whether the device accepted it; exceptions from the
        /// HTTP call or from reading the reply are left to the retry loop in UpdateFirmware.
        /// </summary>
        private bool sendChunk(byte[] chunk, int idx, int iTotal)
        {
            bool ret = true;

            byte crc = chunk.CRC8();
            // Hex-encodes the chunk with spaces removed; len below is the length of this text, not
            // the byte count of the chunk.
            string data = chunk.ToHexString().Replace(" ", "");

            string jsonData = JSONUtility<PacketChunk>.Serialize(new PacketChunk() { type = 2, idx = idx, crc = crc, len = data.Length, data = data });

            StringContent content = new StringContent(jsonData, Encoding.UTF8, "application/json");
            string url = @"http://" + this.config.IPAddress + @"/api/v1/system/updateFirmware";
            using (HttpClient client = new HttpClient())
            {
                HttpResponseMessage response = client.PostAsync(url, content).GetAwaiter().GetResult();

                // Pauses 100 ms after every chunk post before reading the reply, so each chunk
                // takes at least that long even when the device answers at once.
                System.Threading.Thread.Sleep(100);

                string responseContent = response.Content.ReadAsStringAsync().Result;

                Response resp = JSONUtility<Response>.Deserialize(responseContent);
                // A nonzero ret also publishes an error message, which the retry loop then
                // replaces with its next progress message.
                if (resp.ret != 0)
                {
                    _deviceMessage.MessageType = DeviceMessageType.Error;
                    _deviceMessage.LogMessage = @"Unable to send chunk";
                    DeviceActivityStatusChanged(_deviceMessage);

                    return false;
                }
                // A reply body that contains FAIL anywhere is also a failure, even when ret is 0,
                // but no error message is sent in that case.
                if (responseContent.Contains(@"FAIL"))
                    return false;
            }

            return ret;
        }

        /// <summary>
        /// Only this entry of the downloaded archive is extracted, to read the local firmware name
        /// and version.
        /// </summary>
        private string updateVersionFilename = @"version.json";
        /// <summary>
        /// Fills one of the three VersionInfo properties, depending on the phase, and returns
        /// whether that succeeded; any other phase value returns false.
        /// </summary>
        protected override bool CheckVersionInfo(DeviceUpdateOperationPhases phases)
        {
            bool ret = false;

            //***************** Local Version Info
            if (phases == DeviceUpdateOperationPhases.LocalVersionInfo)
            {
                if (_deviceMessage == null)
                    return ret;

                // A scratch folder under UpdatesPath that is emptied on every failure below but
                // left in place after success.
                string firmwareUpdateFolder = System.IO.Path.Combine(UpdatesPath, "temp");

                System.IO.FileInfo fivi = new System.IO.FileInfo(this.DownloadFilePath);

                if (!fivi.Exists)
                {
                    _deviceMessage.MessageType = DeviceMessageType.Error;
                    _deviceMessage.LogMessage = String.Format(@"Firmware file inconsistent, no {0} file available", fivi.FullName);
                    DeviceActivityStatusChanged(_deviceMessage);

                    Utility.DeleteAllFilesInFolder(firmwareUpdateFolder);
                    return ret;
                }

                // The size and date reported for the local version are those of the downloaded
                // archive, not of the extracted version file.
                DateTime LocalUpdateDate = fivi.LastWriteTime;
                long localSize = fivi.Length;

                if (!ExtractZipContent(fivi.FullName, this.ArchivePassword, firmwareUpdateFolder, updateVersionFilename))
                    return ret;

                fivi = new System.IO.FileInfo(System.IO.Path.Combine(firmwareUpdateFolder, updateVersionFilename));

                if (!fivi.Exists)
                {
                    _deviceMessage.MessageType = DeviceMessageType.Error;
                    _deviceMessage.LogMessage = String.Format(@"Firmware file inconsistent, no {0} file available", updateVersionFilename);
                    DeviceActivityStatusChanged(_deviceMessage);

                    Utility.DeleteAllFilesInFolder(firmwareUpdateFolder);
                    return ret;
                }


                // read from firmware version.json to get model name and version
                string filename = System.IO.Path.Combine(firmwareUpdateFolder, updateVersionFilename);
                CysaLinDeviceFirmwareVersion dfv = JSONUtility<CysaLinDeviceFirmwareVersion>.DeserializeFromFilename(filename);

                // CheckFirmwareFile decides whether the version file belongs to this device. On
                // false, the message names the product found, or Checking... when no object could
                // be read from the file.
                ret = CheckFirmwareFile(dfv);

                if (!ret)
                {
                    _deviceMessage.MessageType = DeviceMessageType.Error;
                    _deviceMessage.LogMessage = String.Format(@"Bad product firmware, you are trying to install firmware of product {0} in {1}", (dfv == null ? @"Checking..." : dfv.Name), Name);
                    DeviceActivityStatusChanged(_deviceMessage);

                    Utility.DeleteAllFilesInFolder(firmwareUpdateFolder);
                    return ret;
                }

                // LocalVersionInfo is replaced only when every check above has passed, so a failed
                // run keeps any earlier value.
                LocalVersionInfo = new VersionInfo(dfv.Name, dfv.Version, localSize, LocalUpdateDate);
            }
            //***************** Remote version info
            else if (phases == DeviceUpdateOperationPhases.RemoteVersionInfo)
            {
                if (_deviceMessage == null)
                    return ret;

                _deviceMessage.MessageType = DeviceMessageType.Info;
                _deviceMessage.LogMessage = @"Check remote last firmware available...";
                DeviceActivityStatusChanged(_deviceMessage);

                // get update size
                try
                {
                    // This is the same archive URL as in the download phase; the GET here is used
                    // only to read the response's Content-Length.
                    System.Uri fileUri = new System.Uri(this.URIFirmwareAxel + String.Join("/", Name, Name + this.FileExtension));
                    long iFirmwareSize = 0;

                    System.Net.HttpWebRequest req = (System.Net.HttpWebRequest)System.Net.WebRequest.Create(fileUri);
                    req.Method = @"GET";

                    using (System.Net.WebResponse resp = req.GetResponse())
                    {
                        iFirmwareSize = resp.ContentLength;
                    }

                    // ContentLength is -1 when the server sends no length, so both an unknown size
                    // and an empty size end the phase here.
                    if (iFirmwareSize <= 0)
                    {
                        _deviceMessage.MessageType = DeviceMessageType.Error;
                        _deviceMessage.LogMessage = @"Remote update file size is 0";
                        DeviceActivityStatusChanged(_deviceMessage);

                        return ret;
                    }

                    // get update version
                    fileUri = new System.Uri(String.Join("/", this.URIFirmwareAxel, Name, "Ver-" + Name + ".txt"));
                    // Here String.Join inserts the separators, so the text file is read from
                    // URIFirmwareAxel/CysaLin/Ver-CysaLin.txt.
                    req = (System.Net.HttpWebRequest)System.Net.WebRequest.Create(fileUri);
                    req.Method = @"GET";

                    StringBuilder sb = new StringBuilder();
                    using (System.Net.WebResponse resp = req.GetResponse())
                    {
                        using (System.IO.Stream stm = resp.GetResponseStream())
                        {
                            using (System.IO.StreamReader stmSR = new System.IO.StreamReader(stm))
                            {
                                sb.Append(stmSR.ReadToEnd());
                            }
                        }
                    }

                    if (sb.Length <= 0)
                    {
                        _deviceMessage.MessageType = DeviceMessageType.Error;
                        _deviceMessage.LogMessage = @"Remote file version is null or empty";
                        DeviceActivityStatusChanged(_deviceMessage);

                        return ret;
                    }

                    string[] parts = sb.ToString().Split(new char[] { '>' }, StringSplitOptions.RemoveEmptyEntries); // The filename MUST NOT contain the > character

                    // The text must split into exactly three non-empty fields (name, version and
                    // release time), and the time field must be 13 characters long after trimming.
                    // Because empty entries are dropped, a>>b>c still yields three fields.
                    if ((parts == null || parts.Length != 3) || (parts[2].Trim().Length != 13))
                    {
                        _deviceMessage.MessageType = DeviceMessageType.Error;
                        _deviceMessage.LogMessage = "Remote file version is not well formatted";
                        DeviceActivityStatusChanged(_deviceMessage);

                        return ret;
                    }

                    // The file-name field loses any directory and extension, keeping only the bare
                    // name.
                    string FirmwareName = System.IO.Path.GetFileNameWithoutExtension(parts[0].Trim());
                    string FirmwareVersion = parts[1].Trim();
                    string FirmwareReleaseDate = parts[2].Trim();

                    // The time field is read by position: characters 0-3 give the year, 4-5 the
                    // month, 6-7 the day, 8 is skipped, 9-10 give the hour and 11-12 the minute,
                    // with seconds set to 0. Non-digits or out-of-range values throw and end in
                    // the catch below.
                    DateTime t = new DateTime(Convert.ToInt32(FirmwareReleaseDate.Substring(0, 4)), Convert.ToInt32(FirmwareReleaseDate.Substring(4, 2)), Convert.ToInt32(FirmwareReleaseDate.Substring(6, 2)), Convert.ToInt32(FirmwareReleaseDate.Substring(9, 2)), Convert.ToInt32(FirmwareReleaseDate.Substring(11, 2)), 0);//2020 01 03 09:41
                    RemoteVersionInfo = new VersionInfo(FirmwareName, FirmwareVersion, iFirmwareSize, t);

                    ret = (RemoteVersionInfo != null);
                }
                catch(Exception ex)
                {
                    // Any failure of the two requests or of the parsing is reported with the
                    // exception text and leaves ret false.
                    _deviceMessage.MessageType = DeviceMessageType.Error;
                    _deviceMessage.LogMessage = ex.Message;
                    DeviceActivityStatusChanged(_deviceMessage);
                }
            }
            //***************** device version info
            else if (phases == DeviceUpdateOperationPhases.DeviceVersionInfo)
            {
                // Unlike the other two phases, this one has no try/catch and does not check
                // _deviceMessage, so request and parse errors propagate to the caller of Execute.
                string url = @"http://" + this.config.IPAddress + @"/api/v1/getstatus";
                using (HttpClient client = new HttpClient())
                {
                    HttpResponseMessage response = client.GetAsync(url).GetAwaiter().GetResult();

                    System.Threading.Thread.Sleep(100);

                    string responseContent = response.Content.ReadAsStringAsync().Result;

                    CysaLinStatus resp = JSONUtility<CysaLinStatus>.Deserialize(responseContent);

                    // Only the version field of the status reply is used, under the fixed name
                    // RELEASE.
                    this.DeviceVersionInfo = new VersionInfo(@"RELEASE", resp.version);
                }

                ret = (this.DeviceVersionInfo != null);
            }

            return ret;
        }

        /// <summary>
        /// Colour triple nested in the device status reply.
        /// </summary>
        private class Maincolor
        {
            public int r { get; set; }
            public int g { get; set; }
            public int b { get; set; }
        }

        /// <summary>
        /// Shape of the getstatus reply; CheckVersionInfo reads only version.
        /// </summary>
        private class CysaLinStatus
        {
            public string machinename { get; set; }
            public string version { get; set; }
            public int mode { get; set; }
            public Maincolor maincolor { get; set; } //// key is missing when the machine is in PULSE mode
        }

        private class PacketEnd
        {
            public int type { get; set; }
        }

        /// <summary>
        /// JSON body for the start packet (type 1) and, with only type set, for the end packet
        /// (type 3).
        /// </summary>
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

        /// <summary>
        /// JSON body for each type 2 chunk: the zero-based index, the CRC8 of the chunk bytes, the
        /// hex text and its character count.
        /// </summary>
        private class PacketChunk
        {
            public int type { get; set; }
            public int idx { get; set; }
            public int crc { get; set; }
            public string data { get; set; }
            public int len { get; set; }
        }

        /// <summary>
        /// Reply shape shared by all update requests; ret 0 is the only value the checks treat as
        /// success.
        /// </summary>
        private class Response
        {
            public int ret { get; set; }
            public string msg { get; set; }
            public object pyl { get; set; }
        }
    }
}

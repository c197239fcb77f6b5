// Stand-in for the firmware updater host's library (UpdaterLibrary), which no registry serves: the
// device plugin base the CysaLin plugins derive from. Its calls do the work for real: download over
// HTTP, extraction of the password-protected firmware zip (SharpZipLib), the firmware's product
// check, and the activity event the host listens to. The firmware server's address is a setting:
// appSettings "UpdaterLibrary.FirmwareAddress".
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Net;
using ICSharpCode.SharpZipLib.Zip;
using UpdaterLibrary.Config;

namespace UpdaterLibrary
{
    /// <summary>Marks a class as a device plugin the host loads.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class DevicePluginAttribute : Attribute { }

    /// <summary>A device the host can find by name on the network.</summary>
    public interface IPulsar
    {
        string SearchName { get; }
    }

    /// <summary>The steps of an update, as the host runs them; each plugin answers the ones it knows.</summary>
    public enum DeviceUpdateOperationPhases
    {
        None,
        UpdateRequest,
        BeginUpdate,
        RemoteVersionInfo,
        DownloadUpdate,
        LocalVersionInfo,
        ExtractUpdate,
        DeviceVersionInfo,
        CheckUpdate,
        UpdateFirmware,
        EndUpdate,
        CheckVersion,
        CheckRemoteFirmwareVersionInfo,
        DownloadUpdates,
        CheckFirmwareVersionInfo,
        ExtractContentStarted,
        ExtractContent,
        UpdateFirmwareStarted,
        CheckUpdateStopped
    }

    /// <summary>A device whose firmware the host updates, one phase at a time.</summary>
    public abstract class Device
    {
        /// <summary>The firmware server's address, ending in '/'.</summary>
        public static string FirmwareAddress = ConfigurationManager.AppSettings["UpdaterLibrary.FirmwareAddress"] ?? string.Empty;

        protected DeviceMessage _deviceMessage;

        /// <summary>Raised with each activity message of the device.</summary>
        public event EventHandler<DeviceMessage> DeviceActivity;

        public abstract string Name { get; }
        public abstract string DisplayName { get; }
        public abstract IConfig Config { get; set; }
        public abstract string UpdatesPath { get; set; }
        public abstract byte[] Picture { get; set; }
        protected abstract string ArchivePassword { get; }
        protected abstract int RebootWaitingMsec { get; set; }
        protected abstract int CheckUpdateTimeoutMsec { get; set; }

        public VersionInfo LocalVersionInfo { get; protected set; }
        public VersionInfo RemoteVersionInfo { get; protected set; }
        public VersionInfo DeviceVersionInfo { get; protected set; }

        protected string URIFirmwareAxel { get { return FirmwareAddress; } }
        protected string FileExtension { get { return ".zip"; } }

        /// <summary>Where the firmware zip is downloaded: the device's name in the updates folder.</summary>
        protected string DownloadFilePath { get { return Path.Combine(UpdatesPath, Name + FileExtension); } }

        public abstract void Close();
        public abstract bool Execute(DeviceUpdateOperationPhases phases);
        protected abstract bool CheckVersionInfo(DeviceUpdateOperationPhases phases);

        protected void DeviceActivityStatusChanged(DeviceMessage message)
        {
            EventHandler<DeviceMessage> activity = DeviceActivity;
            if (activity != null) activity(this, message);
        }

        private bool Report(DeviceMessageType type, string text, bool result)
        {
            _deviceMessage.MessageType = type;
            _deviceMessage.LogMessage = text;
            DeviceActivityStatusChanged(_deviceMessage);
            return result;
        }

        /// <summary>Downloads the firmware zip to DownloadFilePath.</summary>
        protected bool DownloadFirmwareUpdate(Uri uri)
        {
            try
            {
                Report(DeviceMessageType.Info, "Downloading " + uri + " ...", true);
                Directory.CreateDirectory(UpdatesPath);
                using (WebClient client = new WebClient()) client.DownloadFile(uri, DownloadFilePath);
                return Report(DeviceMessageType.Info, "Downloaded " + new FileInfo(DownloadFilePath).Length + " bytes", true);
            }
            catch (Exception ex)
            {
                return Report(DeviceMessageType.Error, ex.Message, false);
            }
        }

        /// <summary>Extracts the zip's files (only the one named, when a name is given) into the folder, with the password.</summary>
        protected bool ExtractZipContent(string zipFile, string password, string folder, string fileName)
        {
            try
            {
                Directory.CreateDirectory(folder);
                using (ZipFile zip = new ZipFile(zipFile) { Password = password })
                {
                    foreach (ZipEntry entry in zip)
                    {
                        string name = Path.GetFileName(entry.Name);
                        if (!entry.IsFile || (!string.IsNullOrEmpty(fileName) && !string.Equals(name, fileName, StringComparison.OrdinalIgnoreCase)))
                            continue;
                        string target = Path.Combine(folder, name);
                        using (Stream input = zip.GetInputStream(entry))
                        using (FileStream output = File.Create(target))
                            input.CopyTo(output);
                        // A program in the zip stays runnable off Windows.
                        if (entry.HostSystem == (int)HostSystemID.Unix && ((entry.ExternalFileAttributes >> 16) & 0x40) != 0 && Path.DirectorySeparatorChar == '/')
                            Process.Start(new ProcessStartInfo("chmod", "+x \"" + target + "\"") { UseShellExecute = false }).WaitForExit();
                    }
                }
                return Report(DeviceMessageType.Info, "Extracted " + Path.GetFileName(zipFile) + " to " + folder, true);
            }
            catch (Exception ex)
            {
                return Report(DeviceMessageType.Error, ex.Message, false);
            }
        }

        /// <summary>Whether the firmware is this device's product.</summary>
        protected bool CheckFirmwareFile(DeviceFirmwareVersion firmware)
        {
            return firmware != null && string.Equals(firmware.Name, Name, StringComparison.OrdinalIgnoreCase);
        }
    }
}

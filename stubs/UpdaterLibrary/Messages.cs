// Stand-in for the firmware updater host's library (UpdaterLibrary), which no registry serves: the
// activity messages, versions and JSON and file helpers the CysaLin plugins use.
using System;
using System.IO;
using Newtonsoft.Json;

namespace UpdaterLibrary
{
    public enum DeviceMessageType
    {
        None,
        Info,
        Information = Info,
        Error
    }

    /// <summary>A device's activity message.</summary>
    public class DeviceMessage : EventArgs
    {
        public DeviceMessageType MessageType { get; set; }
        public string LogMessage { get; set; }

        public void Clear()
        {
            MessageType = DeviceMessageType.None;
            LogMessage = string.Empty;
        }
    }

    /// <summary>The product and version a firmware's version.json names.</summary>
    public class DeviceFirmwareVersion
    {
        public string Name { get; set; }
        public string Version { get; set; }
    }

    /// <summary>A firmware version: product, version, size and date; ordered by version.</summary>
    public class VersionInfo : IComparable<VersionInfo>
    {
        public VersionInfo(string name, string version, long size = 0, DateTime date = default(DateTime))
        {
            Name = name;
            Version = version;
            Size = size;
            Date = date;
        }

        public string Name { get; private set; }
        public string Version { get; private set; }
        public long Size { get; private set; }
        public DateTime Date { get; private set; }

        public int CompareTo(VersionInfo other)
        {
            return System.Version.Parse(Version).CompareTo(System.Version.Parse(other.Version));
        }

        public override string ToString()
        {
            return Name + " " + Version;
        }
    }

    public static class JSONUtility<T>
    {
        public static string Serialize(T value)
        {
            return JsonConvert.SerializeObject(value);
        }

        public static T Deserialize(string json)
        {
            return JsonConvert.DeserializeObject<T>(json);
        }

        public static T DeserializeFromFilename(string fileName)
        {
            return Deserialize(File.ReadAllText(fileName));
        }
    }

    public static class Utility
    {
        public static void DeleteAllFilesInFolder(string folder)
        {
            if (!Directory.Exists(folder)) return;
            foreach (string file in Directory.GetFiles(folder)) File.Delete(file);
        }
    }
}

namespace UpdaterLibrary.Config
{
    /// <summary>How the host reaches a device.</summary>
    public interface IConfig { }

    public class IPConfig : IConfig
    {
        /// <summary>The device's address, "host" or "host:port".</summary>
        public string IPAddress { get; set; }
    }

    public class RS232Config : IConfig
    {
        public string COMPort { get; set; }
    }
}

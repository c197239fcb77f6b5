using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using UpdaterLibrary;
using UpdaterLibrary.Config;

namespace CysaLin.Example
{
    /// <summary>
    /// The host's part of a firmware update: finds the device plugins in CysaLin.dll by their
    /// attribute, gives the chosen one its config, and runs its phases in order, printing each
    /// activity message.
    ///   CysaLin.Example CysaLinDevice 127.0.0.1:8095 http://127.0.0.1:8095/ [updates folder]
    ///   CysaLin.Example CysaLinSd /tmp/ttyA http://127.0.0.1:8095/ [updates folder]
    /// </summary>
    internal static class Program
    {
        private static readonly DeviceUpdateOperationPhases[] NetworkPhases =
        {
            DeviceUpdateOperationPhases.UpdateRequest, DeviceUpdateOperationPhases.BeginUpdate,
            DeviceUpdateOperationPhases.RemoteVersionInfo, DeviceUpdateOperationPhases.DownloadUpdate,
            DeviceUpdateOperationPhases.LocalVersionInfo, DeviceUpdateOperationPhases.DeviceVersionInfo,
            DeviceUpdateOperationPhases.ExtractUpdate, DeviceUpdateOperationPhases.CheckUpdate,
            DeviceUpdateOperationPhases.UpdateFirmware
        };

        private static readonly DeviceUpdateOperationPhases[] SerialPhases =
        {
            DeviceUpdateOperationPhases.CheckVersion, DeviceUpdateOperationPhases.CheckRemoteFirmwareVersionInfo,
            DeviceUpdateOperationPhases.DownloadUpdates, DeviceUpdateOperationPhases.CheckFirmwareVersionInfo,
            DeviceUpdateOperationPhases.ExtractContentStarted, DeviceUpdateOperationPhases.ExtractContent,
            DeviceUpdateOperationPhases.UpdateFirmware, DeviceUpdateOperationPhases.UpdateFirmwareStarted,
            DeviceUpdateOperationPhases.CheckUpdateStopped
        };

        private static int Main(string[] args)
        {
            if (args.Length < 3)
            {
                Console.WriteLine("usage: CysaLin.Example <plugin> <device address or serial port> <firmware server URL> [updates folder]");
                return 2;
            }
            Assembly plugins = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CysaLin.dll"));
            Type[] found = plugins.GetTypes().Where(t => t.GetCustomAttributes(typeof(DevicePluginAttribute), false).Length > 0).ToArray();
            Console.WriteLine("Device plugins: " + string.Join(", ", found.Select(t => t.Name)));
            Type chosen = found.FirstOrDefault(t => t.Name == args[0]);
            if (chosen == null)
            {
                Console.WriteLine("No device plugin " + args[0]);
                return 2;
            }

            Device device = (Device)Activator.CreateInstance(chosen);
            device.DeviceActivity += (sender, message) => Console.WriteLine("  [" + message.MessageType + "] " + message.LogMessage);
            Device.FirmwareAddress = args[2].EndsWith("/") ? args[2] : args[2] + "/";
            device.UpdatesPath = args.Length > 3 ? args[3] : Path.Combine(Path.GetTempPath(), "CysaLinUpdates");
            IPConfig network = device.Config as IPConfig;
            if (network != null) network.IPAddress = args[1];
            else ((RS232Config)device.Config).COMPort = args[1];
            Console.WriteLine("Updating " + device.DisplayName + " at " + args[1] + " from " + Device.FirmwareAddress);

            foreach (DeviceUpdateOperationPhases phase in network != null ? NetworkPhases : SerialPhases)
            {
                if (!Run(device, phase)) return 1;
                if (phase == DeviceUpdateOperationPhases.DeviceVersionInfo)
                {
                    Console.WriteLine("Remote " + device.RemoteVersionInfo + ", local " + device.LocalVersionInfo + ", device " + device.DeviceVersionInfo);
                    if (device.DeviceVersionInfo.CompareTo(device.LocalVersionInfo) >= 0)
                    {
                        Console.WriteLine("The device is up to date.");
                        return Run(device, DeviceUpdateOperationPhases.EndUpdate) ? 0 : 1;
                    }
                }
            }
            if (network != null)
            {
                // The device reboots into the new firmware: wait until it reports it.
                Console.WriteLine("Waiting for the device to reboot ...");
                for (int i = 0; i < 30 && Run(device, DeviceUpdateOperationPhases.DeviceVersionInfo) && device.DeviceVersionInfo.CompareTo(device.LocalVersionInfo) < 0; i++)
                    Thread.Sleep(1000);
                Console.WriteLine("Device " + device.DeviceVersionInfo);
                if (device.DeviceVersionInfo.CompareTo(device.LocalVersionInfo) < 0 || !Run(device, DeviceUpdateOperationPhases.EndUpdate)) return 1;
            }
            device.Close();
            Console.WriteLine("Update done.");
            return 0;
        }

        private static bool Run(Device device, DeviceUpdateOperationPhases phase)
        {
            Console.WriteLine(phase);
            bool done;
            try
            {
                done = device.Execute(phase);
                // An address that answers, but not as a device does, gives no version to compare.
                if (done && phase == DeviceUpdateOperationPhases.DeviceVersionInfo && device.DeviceVersionInfo.Version == null)
                    throw new InvalidDataException("The device reported no version.");
            }
            catch (Exception ex)
            {
                Console.WriteLine("  " + ex.GetBaseException().Message);
                done = false;
            }
            if (!done) Console.WriteLine(phase + " failed.");
            return done;
        }
    }
}

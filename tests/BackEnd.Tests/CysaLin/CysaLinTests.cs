using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using BackEnd.Tests.Servers;
using CysaLin;
using GalvoRo.Extensions;
using UpdaterLibrary;
using UpdaterLibrary.Config;
using Xunit;

namespace BackEnd.Tests.CysaLin
{
    public class CysaLinTests
    {
        [Fact]
        public void BytesHaveTheirCrc8SlicesAndHexText()
        {
            // The CRC-8 (polynomial 0x07) check value.
            Assert.Equal(0xF4, Encoding.ASCII.GetBytes("123456789").CRC8());
            Assert.Equal(0, new byte[0].CRC8());
            Assert.Equal(new[] { 1024, 1024, 452 }, new byte[2500].Slices(1024).Select(s => s.Length));
            byte[] data = Enumerable.Range(0, 10).Select(i => (byte)i).ToArray();
            Assert.Equal(data, new byte[0].Concat(data.Slices(3).SelectMany(s => s)));
            Assert.Equal("0A FF 10", new byte[] { 0x0A, 0xFF, 0x10 }.ToHexString());
        }

        /// <summary>The device stand-in (also the firmware server), with the device plugin pointed at it as the host does.</summary>
        private static CysaLinDevice Plugin(LocalServer device, string options, List<string> log)
        {
            device.Start("/usr/bin/python3", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CysaLinDevice", "server.py")
                + " --port {port} --password '<archive-password>' --size 3000" + options);
            Device.FirmwareAddress = "http://127.0.0.1:" + device.Port + "/";
            CysaLinDevice plugin = new CysaLinDevice { UpdatesPath = Path.Combine(device.Folder, "updates") };
            ((IPConfig)plugin.Config).IPAddress = "127.0.0.1:" + device.Port;
            plugin.DeviceActivity += (s, m) => log.Add(m.LogMessage);
            foreach (DeviceUpdateOperationPhases phase in new[] { DeviceUpdateOperationPhases.RemoteVersionInfo, DeviceUpdateOperationPhases.DownloadUpdate,
                DeviceUpdateOperationPhases.LocalVersionInfo, DeviceUpdateOperationPhases.DeviceVersionInfo, DeviceUpdateOperationPhases.ExtractUpdate })
                Assert.True(plugin.Execute(phase), phase.ToString());
            return plugin;
        }

        [Fact]
        public void TheDeviceTakesTheFirmwareInPacketsAndRebootsIntoIt()
        {
            using (LocalServer device = new LocalServer())
            {
                List<string> log = new List<string>();
                CysaLinDevice plugin = Plugin(device, "", log);
                Assert.Equal("1.1.0", plugin.RemoteVersionInfo.Version);
                Assert.Equal("1.1.0", plugin.LocalVersionInfo.Version);
                Assert.Equal("1.0.0", plugin.DeviceVersionInfo.Version);
                Assert.True(File.Exists(Path.Combine(plugin.UpdatesPath, "CysaLin.bin")));

                Assert.True(plugin.Execute(DeviceUpdateOperationPhases.UpdateFirmware));
                Assert.Contains("Sending chunk 3 of 3\t100%. Retry: 1", log);
                for (int i = 0; i < 50 && plugin.DeviceVersionInfo.Version != "1.1.0"; i++)
                {
                    Thread.Sleep(100);
                    Assert.True(plugin.Execute(DeviceUpdateOperationPhases.DeviceVersionInfo));
                }
                Assert.Equal("1.1.0", plugin.DeviceVersionInfo.Version);
            }
        }

        [Fact]
        public void AChunkWhoseCrcDoesNotMatchIsRefusedAndTheUpdateFails()
        {
            using (LocalServer device = new LocalServer())
            {
                List<string> log = new List<string>();
                CysaLinDevice plugin = Plugin(device, " --corrupt-chunk 1", log);
                Assert.False(plugin.Execute(DeviceUpdateOperationPhases.UpdateFirmware));
                Assert.Contains("Unable to send chunk", log);
                Assert.Equal("Error sending chunk 2 of 3\t66%. Retry: 5", log.Last());
                Assert.True(plugin.Execute(DeviceUpdateOperationPhases.DeviceVersionInfo));
                Assert.Equal("1.0.0", plugin.DeviceVersionInfo.Version);
            }
        }
    }
}

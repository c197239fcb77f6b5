using System;
using System.IO;
using BackEnd.Tests.Servers;
using BackEnd.Tests.SocialHub;
using SHTigerShark;
using SHWatchFolder;
using Xunit;

namespace BackEnd.Tests.SNMP
{
    public class TigerSharkTests
    {
        [Fact]
        public void EachMessageIsSentToTheDeviceAsRadioTextOfAtMost64Characters()
        {
            string inbox = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "tshark" + Guid.NewGuid().ToString("N"))).FullName;
            using (Snmpd device = new Snmpd())
            {
                TigerShark target = new TigerShark { IPAddress = "127.0.0.1", UdpPort = device.Port };
                string text = null;
                using (HubCross hub = new HubCross(new WatchFolder { Name = "inbox", FolderPath = inbox, Interval = 1 }, target))
                {
                    HubCross.Drop(inbox, "ann.txt", f => File.WriteAllText(f, "Play something blue"));
                    hub.RunUntil(() => (text = device.Get(Snmpd.RadioText)) == "\"RADIOTEXT, \\\"annPlay something blue\\\"\"");
                    Assert.Equal("\"RADIOTEXT, \\\"annPlay something blue\\\"\"", text);

                    HubCross.Drop(inbox, "bob.txt", f => File.WriteAllText(f, "Greetings from the lake, where the sun is shining all day long"));
                    hub.RunUntil(() => (text = device.Get(Snmpd.RadioText)) != "\"RADIOTEXT, \\\"annPlay something blue\\\"\"");
                }
                // 63 characters and the closing quote.
                Assert.Equal("\"RADIOTEXT, \\\"bobGreetings from the lake, where the sun is shinin\\\"\"", text);
            }
            Directory.Delete(inbox, true);
        }

        [Fact]
        public void ThePanelTestsTheAddressAndPingsIt()
        {
            using (TigerSharkPanel panel = new TigerSharkPanel())
            {
                TigerShark target = new TigerShark { IPAddress = "127.0.0.300" };
                panel.SetTarget(target);
                Assert.False(panel.Test());
                target.IPAddress = "127.0.0.1";
                panel.SetTarget(target);
                Assert.True(panel.Test());
            }
        }
    }
}

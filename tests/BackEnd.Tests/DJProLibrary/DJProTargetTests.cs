using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using BackEnd.Tests.SocialHub;
using DJProLibrary.Data;
using SHDJPro;
using SHWatchFolder;
using Xunit;

namespace BackEnd.Tests.DJProLibrary
{
    public class DJProTargetTests
    {
        /// <summary>Half a second of silence: 8 kHz, mono, 16 bits.</summary>
        private static void WriteWav(string file)
        {
            using (BinaryWriter w = new BinaryWriter(File.Create(file)))
            {
                w.Write(Encoding.ASCII.GetBytes("RIFF")); w.Write(36 + 8000); w.Write(Encoding.ASCII.GetBytes("WAVEfmt "));
                w.Write(16); w.Write((short)1); w.Write((short)1); w.Write(8000); w.Write(16000); w.Write((short)2); w.Write((short)16);
                w.Write(Encoding.ASCII.GetBytes("data")); w.Write(8000); w.Write(new byte[8000]);
            }
        }

        [Fact]
        public void TextMessagesGoToTheDaysSmsFileAndAudioIsImportedIntoTheCategory()
        {
            using (RadioFolder radio = new RadioFolder())
            {
                string inbox = Directory.CreateDirectory(Path.Combine(radio.Root, "inbox")).FullName;
                string sms = Directory.CreateDirectory(Path.Combine(radio.Root, "sms")).FullName;
                DJPro target = new DJPro { TargetDir = sms, RadioPath = radio.CommandLine, Table = "SOCIAL", MediaEnabled = true };
                using (HubCross hub = new HubCross(new WatchFolder { Name = "inbox", FolderPath = inbox, FolderPathSearchPattern = "*.txt|*.wav", Interval = 1 }, target))
                {
                    HubCross.Drop(inbox, "ann.txt", f => File.WriteAllText(f, "Play something blue"));
                    HubCross.Drop(inbox, "bob.txt", f => File.WriteAllText(f, "Greetings, from the lake"));
                    HubCross.Drop(inbox, "call.wav", WriteWav);
                    hub.RunUntil(() => target.Sent.Count >= 3);
                }
                Assert.Equal(3, target.Sent.Count);

                string[] lines = File.ReadAllLines(Path.Combine(sms, string.Format("{0:dd-MM-yy}", DateTime.Now) + ".SMS"), Encoding.GetEncoding(1252));
                Assert.Equal(new[] { "[STAT]", "N_SMS=2" }, lines.Take(2));
                Assert.Contains(lines, l => l.StartsWith("ann,") && l.EndsWith(",Play something blue"));
                Assert.Contains(lines, l => l.StartsWith("bob,") && l.EndsWith(",Greetings, from the lake"));

                Common common = new Common();
                common.InitCommon(null, "", radio.CommandLine);
                DataRow row = common.DataBaseManager.LoadTableToListDataRow("SOCIAL").Single();
                Assert.Equal("call", row["NOME"]);
                Assert.Equal("inbox", row["GENERE_"]);
                Assert.Equal(Path.Combine(radio.Root, "AUDIO", "SOCIAL", row["CODICE"] + ".wav"), row["PERCORSO"]);
                Assert.True(File.Exists((string)row["PERCORSO"]));
                Assert.False(File.Exists(Path.Combine(inbox, "call.wav")));
                Assert.InRange((double)row["DURATA"], 0.4, 0.6);
            }
        }
    }
}

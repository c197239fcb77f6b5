using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using BackEnd.Tests.TelneRel;
using SHLiveCGBroadcast;
using SHWatchFolder;
using SocialHubLibrary;
using Xunit;

namespace BackEnd.Tests.SocialHub
{
    public class LiveCGBroadcastTests
    {
        /// <summary>Reads one frame, 0xFE ... 0xFF, from the CG program's side of the socket, and answers OK.</summary>
        private static string ReadFrame(Socket cg)
        {
            MemoryStream frame = new MemoryStream();
            byte[] one;
            do
            {
                one = ByteChannelTests.Read(cg, 1);
                if (one.Length == 0) break;
                frame.WriteByte(one[0]);
            } while (one[0] != 0xFF);
            if (frame.Length > 0) cg.Send(new byte[] { 0xFE, (byte)'O', (byte)'K', 0xFF });
            return Encoding.UTF8.GetString(frame.ToArray());
        }

        [Fact]
        public void AMessageGoesToTheCGProgramAsAFrameAndWithdrawRemovesAllOfItsSource()
        {
            TcpListener cgProgram = ByteChannelTests.Listen();
            Hub hub = new Hub();
            WatchFolder source = new WatchFolder();
            LiveCGBroadcast target = new LiveCGBroadcast { IpAddress = "127.0.0.1", Port = ByteChannelTests.PortOf(cgProgram) };
            hub.AddSource(source);
            hub.AddTarget(target);
            Cross cross = new Cross { Source = source };
            cross.Targets.Add(target);
            hub.AddCross(cross);

            MemoryStream png = new MemoryStream();
            new Bitmap(4, 4).Save(png, ImageFormat.Png);
            Message message = new Message { Id = "7", Sender = "ann", Body = "on air", Picture = Image.FromStream(new MemoryStream(png.ToArray())) };

            Socket first = null;
            Task<string> frame = Task.Run(() => { first = cgProgram.AcceptSocket(); return ReadFrame(first); });
            Assert.Equal(1, hub.Send(source, message));
            string sent = frame.Result;
            // The target drops its connection when the answer reaches it, unless that comes while
            // it is still sending: wait for that before the withdraw.
            first.Poll(1000000, SelectMode.SelectRead);
            Assert.StartsWith("\uFFFDWATCHFOLDER(ID=7\uFFFDSENDER=ann\uFFFDIMAGE=", sent);
            Assert.EndsWith("\uFFFDMESSAGE=on air\uFFFD)\uFFFD", sent);
            string image = sent.Substring(sent.IndexOf("IMAGE=") + 6);
            image = image.Substring(0, image.IndexOf('\uFFFD'));
            Assert.Equal(4, Image.FromStream(new MemoryStream(Convert.FromBase64String(image))).Width);
            Assert.Equal(1, target.Sent.Count);

            // The target sends on its connection while that is open; once it has dropped it on the
            // answer, it connects again.
            Task<string> withdraw = Task.Run(() =>
            {
                string again = ReadFrame(first);
                if (again.Length > 0) return again;
                using (Socket cg = cgProgram.AcceptSocket()) return ReadFrame(cg);
            });
            Assert.True(target.WithdrawsMessage());
            Assert.Equal("\uFFFDSOCIAL(REMOVEALL=WATCHFOLDER)\uFFFD", withdraw.Result);
            first.Close();
            cgProgram.Stop();
        }

        [Fact]
        public void WithNoCGProgramListeningTheSendFails()
        {
            TcpListener probe = ByteChannelTests.Listen();
            int port = ByteChannelTests.PortOf(probe);
            probe.Stop();
            Hub hub = new Hub();
            WatchFolder source = new WatchFolder();
            LiveCGBroadcast target = new LiveCGBroadcast { IpAddress = "127.0.0.1", Port = port };
            hub.AddSource(source);
            hub.AddTarget(target);
            Cross cross = new Cross { Source = source };
            cross.Targets.Add(target);
            hub.AddCross(cross);

            Assert.Equal(0, hub.Send(source, new Message { Id = "8", Sender = "bob", Body = "nobody there" }));
            Assert.Empty(target.Sent);
        }
    }
}

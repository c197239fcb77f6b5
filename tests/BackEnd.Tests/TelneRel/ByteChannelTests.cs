using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using TelneRel.ByteCommunication;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    public class ByteChannelTests
    {
        internal static TcpListener Listen()
        {
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            return listener;
        }

        internal static int PortOf(TcpListener listener) { return ((IPEndPoint)listener.LocalEndpoint).Port; }

        internal static byte[] Read(Socket socket, int count)
        {
            socket.ReceiveTimeout = 5000;
            byte[] buffer = new byte[count];
            int read = 0;
            while (read < count)
            {
                int n = socket.Receive(buffer, read, count - read, SocketFlags.None);
                if (n == 0) break;
                read += n;
            }
            return buffer.Take(read).ToArray();
        }

        private static void WaitFor(Func<bool> condition)
        {
            for (int i = 0; i < 100 && !condition(); i++) Thread.Sleep(50);
        }

        private class Ack : ICommand
        {
            public string Description { get { return "ack"; } }
            public byte[] GetBytes() { return Encoding.ASCII.GetBytes("<mos><roAck/></mos>"); }
        }

        [Fact]
        public void SocketNetworkChannelSendsToItsControllerAndQueuesTheReply()
        {
            TcpListener controller = Listen();
            List<byte> queue = new List<byte>();
            using (SocketNetworkChannel channel = new SocketNetworkChannel())
            {
                channel.Settings = new NetworkSettings(ProtocolType.Tcp, 4000, (ushort)PortOf(controller), "127.0.0.1");
                Assert.True(channel.Initialize(queue));
                Assert.True(channel.StartReceiving());

                Assert.True(channel.Send(Encoding.ASCII.GetBytes("PLAY")));
                using (Socket peer = controller.AcceptSocket())
                {
                    Assert.Equal("PLAY", Encoding.ASCII.GetString(Read(peer, 4)));
                    peer.Send(Encoding.ASCII.GetBytes("DONE\0"));
                    WaitFor(() => queue.Count >= 4);
                }
            }
            controller.Stop();
            Assert.Equal("DONE", Encoding.ASCII.GetString(queue.ToArray()));
        }

        [Fact]
        public void MOSChannelQueuesWhatItReceivesAndAcknowledgesIt()
        {
            TcpListener probe = Listen();
            ushort port = (ushort)PortOf(probe);
            probe.Stop();
            List<byte> queue = new List<byte>();
            using (MOSChannel channel = new MOSChannel { IsLower = true })
            {
                channel.Settings = new MOSSettings { LowerPort = port, UpperPort = (ushort)(port + 1), AckCommand = new Ack() };
                Assert.True(channel.Initialize(queue));
                Assert.True(channel.StartReceiving());
                Assert.True(channel.IsConnected());

                using (TcpClient peer = new TcpClient("127.0.0.1", port))
                {
                    byte[] roCreate = Encoding.ASCII.GetBytes("<mos><roCreate/></mos>");
                    peer.GetStream().Write(roCreate, 0, roCreate.Length);
                    byte[] ack = Read(peer.Client, new Ack().GetBytes().Length);
                    Assert.Equal("<mos><roAck/></mos>", Encoding.ASCII.GetString(ack));
                    WaitFor(() => queue.Count >= roCreate.Length);
                    Assert.Equal("<mos><roCreate/></mos>", Encoding.ASCII.GetString(queue.ToArray()));
                }
            }
        }

        /// <summary>A serial channel that collects what its port receives.</summary>
        private class CollectingSerialChannel : AbstractSerialChannel
        {
            public readonly StringBuilder Received = new StringBuilder();

            protected override void AnalyzeSerialPortData()
            {
                lock (Received) Received.Append(serialPort.ReadExisting());
            }
        }

        [Fact]
        public void AbstractSerialChannelReadsWhatThePeerWrites()
        {
            string dir = Path.Combine(Path.GetTempPath(), "pty" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            string ours = Path.Combine(dir, "ttyA"), theirs = Path.Combine(dir, "ttyB");
            Process socat = Process.Start(new ProcessStartInfo("socat", "pty,raw,echo=0,link=" + ours + " pty,raw,echo=0,link=" + theirs) { UseShellExecute = false });
            try
            {
                WaitFor(() => File.Exists(ours) && File.Exists(theirs));
                CollectingSerialChannel channel = new CollectingSerialChannel
                {
                    Settings = new SerialPortSettings { PortName = ours, BaudRate = 9600 }
                };
                Assert.True(channel.StartReceiving());
                Assert.True(channel.IsConnected());

                using (FileStream peer = new FileStream(theirs, FileMode.Open, FileAccess.Write))
                {
                    byte[] cue = Encoding.ASCII.GetBytes("CUE 1\r");
                    peer.Write(cue, 0, cue.Length);
                    peer.Flush();
                }
                WaitFor(() => { lock (channel.Received) return channel.Received.ToString() == "CUE 1\r"; });
                Assert.Equal("CUE 1\r", channel.Received.ToString());
                Assert.True(channel.StopReceiving());
                Assert.False(channel.IsConnected());
            }
            finally
            {
                socat.Kill();
                Directory.Delete(dir, true);
            }
        }
    }
}

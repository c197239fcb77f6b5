using System;
using System.Net.Sockets;
using System.Threading;

namespace TelneRel.Network
{
    /// <summary>
    /// A TCP client that sends bytes and raises DataReceived with each block of bytes that comes
    /// back, on a thread of its own.
    /// </summary>
    public class ByteSocketClient
    {
        public delegate void DataReceivedEventHandler(ByteSocketClient sender, byte[] data);

        public event DataReceivedEventHandler DataReceived;

        private TcpClient _client;

        public int ReceiveBufferSize { get; set; } = 8192;

        public bool IsConnected
        {
            get { TcpClient c = _client; return c != null && c.Client != null && c.Connected; }
        }

        /// <summary>Connects to the address and port; false when the peer cannot be reached.</summary>
        public bool Connect(string ip, string port)
        {
            Close();
            int p;
            if (string.IsNullOrEmpty(ip) || !int.TryParse(port, out p)) return false;
            TcpClient client = new TcpClient();
            try
            {
                client.Connect(ip, p);
            }
            catch (SocketException)
            {
                client.Close();
                return false;
            }
            _client = client;
            new Thread(() => Receive(client)) { IsBackground = true, Name = "ByteSocketClient " + ip + ":" + port }.Start();
            return true;
        }

        public void Send(byte[] data)
        {
            TcpClient c = _client;
            if (c == null || !c.Connected) throw new InvalidOperationException("The socket is not connected.");
            c.GetStream().Write(data, 0, data.Length);
        }

        public void Close()
        {
            TcpClient c = _client;
            _client = null;
            if (c != null) c.Close();
        }

        private void Receive(TcpClient client)
        {
            byte[] buffer = new byte[Math.Max(1, ReceiveBufferSize)];
            try
            {
                NetworkStream stream = client.GetStream();
                int read;
                while ((read = stream.Read(buffer, 0, buffer.Length)) > 0)
                {
                    byte[] data = new byte[read];
                    Array.Copy(buffer, data, read);
                    if (DataReceived != null) DataReceived(this, data);
                }
            }
            catch (Exception)
            {
                // The connection was closed, here or by the peer.
            }
            if (_client == client) Close();
        }
    }
}

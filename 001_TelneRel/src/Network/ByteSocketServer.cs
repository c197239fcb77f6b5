using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace TelneRel.Network
{
    /// <summary>
    /// A TCP server on Port: raises SocketClientConnected for each client that connects and
    /// DataReceived with each block of bytes a client sends; Send answers the clients of one
    /// address.
    /// </summary>
    public class ByteSocketServer
    {
        public delegate void DataReceivedEventHandler(string ip, string host, byte[] data);
        public delegate void SocketClientConnectedEventHandler(Socket client);

        public event DataReceivedEventHandler DataReceived;
        public event SocketClientConnectedEventHandler SocketClientConnected;

        private TcpListener _listener;
        private readonly List<Socket> _clients = new List<Socket>();

        public string Port { get; set; }
        public int ReceiveBufferSize { get; set; } = 8192;

        /// <summary>True while the server listens.</summary>
        public bool IsConnected { get { return _listener != null; } }

        public void StartListen()
        {
            if (_listener != null) return;
            TcpListener listener = new TcpListener(IPAddress.Any, int.Parse(Port));
            listener.Start();
            _listener = listener;
            new Thread(() => Accept(listener)) { IsBackground = true, Name = "ByteSocketServer " + Port }.Start();
        }

        /// <summary>Sends the bytes to every client connected from that address.</summary>
        public void Send(byte[] data, string ip)
        {
            List<Socket> clients;
            lock (_clients) clients = new List<Socket>(_clients);
            foreach (Socket s in clients)
            {
                IPEndPoint remote = s.RemoteEndPoint as IPEndPoint;
                if (remote != null && remote.Address.ToString() == ip) s.Send(data);
            }
        }

        public void Close()
        {
            TcpListener listener = _listener;
            _listener = null;
            if (listener != null) listener.Stop();
            lock (_clients)
            {
                foreach (Socket s in _clients) s.Close();
                _clients.Clear();
            }
        }

        private void Accept(TcpListener listener)
        {
            try
            {
                while (true)
                {
                    Socket client = listener.AcceptSocket();
                    lock (_clients) _clients.Add(client);
                    if (SocketClientConnected != null) SocketClientConnected(client);
                    new Thread(() => Receive(client)) { IsBackground = true }.Start();
                }
            }
            catch (Exception)
            {
                // The listener was stopped.
            }
        }

        private void Receive(Socket client)
        {
            IPEndPoint remote = (IPEndPoint)client.RemoteEndPoint;
            string ip = remote.Address.ToString();
            byte[] buffer = new byte[Math.Max(1, ReceiveBufferSize)];
            try
            {
                int read;
                while ((read = client.Receive(buffer)) > 0)
                {
                    byte[] data = new byte[read];
                    Array.Copy(buffer, data, read);
                    if (DataReceived != null) DataReceived(ip, ip, data);
                }
            }
            catch (Exception)
            {
                // The client went away, or the server was closed.
            }
            lock (_clients) _clients.Remove(client);
            client.Close();
        }
    }
}

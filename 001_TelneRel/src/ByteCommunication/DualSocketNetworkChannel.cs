/*
 * Listens as a socket server on LocalPort and keeps one client socket for the other direction.
 * Bytes received on either socket are appended to a byte queue shared with the caller. The
 * expected order is Initialize with the queue, then assign Settings, then StartReceiving, which
 * creates the server, sets its port and starts listening. When the first client connects, the
 * handler records that client's address in remoteIP and opens a client connection back to it on
 * the same LocalPort; ConnectSender can instead dial ControllerIPAddress on LocalPort. Send goes
 * through the server to remoteIP whenever a server exists, and through the client socket
 * otherwise.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using TelneRel.Functions;
using TelneRel.Functions.SystemInfo;
using TelneRel.Logger;
using TelneRel.Network;
using System.Net.Sockets;

namespace TelneRel.ByteCommunication
{
    public class DualSocketNetworkChannel : IByteChannel
    {
        private ByteLogger byteLogger;

        /// <summary>
        /// Assigning Settings calls LoadSettings immediately. Before StartReceiving this only sets
        /// remoteIP, so StartReceiving loads the settings again once the server exists.
        /// </summary>
        public IChannelSettings Settings
        {
            get
            {
                return settings;
            }
            set
            {
                settings = value;
                LoadSettings();
            }
        }

        #region IChannel members

        public DualSocketNetworkChannel()
            : base()
        {
        }

        public bool LogVerbose { get; set; }

        /// <summary>
        /// Set in UTC each time a non-null chunk is appended to the queue.
        /// </summary>
        public DateTime LastReceivedByteDate { get; private set; }

        #region IByteChannel members
        public bool Initialize(List<byte> inputQueue, ByteLogger byteLogger)
        {
            this.byteLogger = byteLogger;
            // The logger is stored before the queue check, so it is kept even when a null queue
            // makes this return false.
            return Initialize(inputQueue);
        }

        /// <summary>
        /// Initialize internal variables for byte communication
        /// </summary>
        /// <param name="inputQueue">Byte queue to store received data</param>
        /// <returns></returns>
        public bool Initialize(List<byte> inputQueue)
        {
            if (inputQueue == null)
                return false;

            // The caller reads the same list that the socket handlers append to.
            this.inputQueue = inputQueue;
            return true;
        }

        /// <summary>
        /// This method starts receiving asynchronized.
        /// </summary>
        /// <returns></returns>
        public bool StartReceiving()
        {
            if (Settings == null)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Sockets settings not loaded.");
                return false;
            }

            // The server must exist before LoadSettings can give it a port, so these two calls
            // must stay in this order.
            InitRecvSocket();
            LoadSettings();

            try
            {
                // Listen failures are logged only in verbose mode; the caller sees false.
                sockReceiver.StartListen();
            }
            catch (Exception e)
            {
                if (LogVerbose)
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error opening MOS media socket: " + e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Is socket channel connected (null always return false)
        /// </summary>
        /// <returns></returns>
        public bool IsConnected()
        {
            // Reports only the client socket; a server that is listening with no connected client
            // counts as not connected.
            if (sockSender == null)
                return false;

            return sockSender.IsConnected;
        }

        /// <summary>
        /// Is sender socket channel connected
        /// </summary>
        /// <returns></returns>
        public bool IsSenderConnected()
        {
            if (sockSender == null)
                return false;

            return sockSender.IsConnected;
        }

        /// <summary>
        /// Creates the client once, with a 1024-byte receive buffer and a handler feeding the
        /// queue. Any existing connection is closed before dialing ControllerIPAddress on
        /// LocalPort, the same port number the server listens on. Returns false without dialing if
        /// Settings is not NetworkSettings.
        /// </summary>
        public bool ConnectSender()
        {
            if (sockSender == null)
            {
                sockSender = new ByteSocketClient();
                sockSender.ReceiveBufferSize = 1024;
                sockSender.DataReceived += new ByteSocketClient.DataReceivedEventHandler(sockSender_DataReceived);
            }

            if (sockSender.IsConnected)
                sockSender.Close();

            if (!(Settings is NetworkSettings))
                return false;

            NetworkSettings ns = Settings as NetworkSettings;
            if (ns == null)
                return false;

            if (!sockSender.Connect(ns.ControllerIPAddress, ns.LocalPort.ToString()))
                return false;

            return true;
        }

        /// <summary>
        /// This method stops receiving asynchronized.
        /// </summary>
        /// <returns></returns>
        public bool StopReceiving()
        {
            // Closes the server and the client and clears both fields.
            return DeInitRecvSocket();
        }

        /// <summary>
        /// Sends a command over the socket
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public bool Send(ICommand command)
        {
            if (command == null)
                return false;
            if (sockSender == null)
                return false;
            if (command == null)
                return false;

            return Send(command.GetBytes());
        }

        /// <summary>
        /// Sends a command over the socket
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public bool Send(byte[] command)
        {
            if (command == null)
                return false;
            if (sockSender == null)
                return false;
            if (command == null)
                return false;
            
            try
            {
                // With a server present, the data goes out through the server to remoteIP, taken
                // from the settings or from the last connecting client. sockSender only has to be
                // non-null; the client socket sends only when there is no server.
                if (sockReceiver != null)
                {
                    // An empty remoteIP returns false without sending anything.
                    if (String.IsNullOrEmpty(remoteIP))
                        return false;

                    sockReceiver.Send(command, remoteIP);
                }
                else
                {
                    sockSender.Send(command);
                    return true;
                }
            }
            catch (Exception e)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error sending command " + e.Message);
                return false;
            }
            return true;
        }

        #region IDisposable members
        /// <summary>
        /// Dispose all resources when object is no longer needed.
        /// Stop all receiving threads.
        /// </summary>
        public void Dispose()
        {
            StopReceiving();
        }
        #endregion
        #endregion

        #endregion

        public override string ToString()
        {
            return "MOS";
        }

        #region private methods
        private void InitRecvSocket()
        {
            // Runs once per start; DeInitRecvSocket nulls the field, so a restart builds a new
            // server and subscribes again.
            if (sockReceiver != null)
                return;
            
            sockReceiver = new ByteSocketServer();
            sockReceiver.ReceiveBufferSize = 1024;
            sockReceiver.DataReceived += new ByteSocketServer.DataReceivedEventHandler(sockRecv_DataReceived);
            sockReceiver.SocketClientConnected += new ByteSocketServer.SocketClientConnectedEventHandler(sockRecv_SocketClientConnected);
        }

        private bool DeInitRecvSocket()
        {
            // Sender-only use, where ConnectSender ran without StartReceiving: only the client is
            // closed and cleared.
            if (sockReceiver == null)
            {
                if (sockSender != null)
                    sockSender.Close();
                sockSender = null;
                return true;
            }

            // Handlers are removed first so that no data or connect event arrives while the
            // sockets close.
            sockReceiver.DataReceived -= new ByteSocketServer.DataReceivedEventHandler(sockRecv_DataReceived);
            sockReceiver.SocketClientConnected -= new ByteSocketServer.SocketClientConnectedEventHandler(sockRecv_SocketClientConnected);

            try
            {
                sockReceiver.Close();
                if (sockSender != null)
                    sockSender.Close();
            }
            catch (Exception e)
            {
                if (LogVerbose)
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error closing receiver socket: " + e.Message);
                return false;
            }
            finally
            {
                // Both fields are cleared even if Close throws, so a failed stop returns false but
                // a later start still rebuilds everything.
                sockReceiver = null;
                sockSender = null;
            }
            return true;
        }

        /// <summary>
        /// Only the first incoming client gets a reply connection; later clients are ignored while
        /// a connected sender exists.
        /// </summary>
        private void sockRecv_SocketClientConnected(Socket client)
        {
            if (sockSender != null && sockSender.IsConnected)
                return;
            if (client == null)
                return;

            if (Settings == null)
                return;

            NetworkSettings ns = Settings as NetworkSettings;
            if (ns == null)
                return;

            string sPort = ns.LocalPort.ToString();
            string sAdd = client.RemoteEndPoint.ToString();
            string[] sAddArr = sAdd.Split(':');

            // Replaces the controller address from the settings, so server-side sends now go to
            // this client.
            remoteIP = sAddArr[0];

            // This client is created without the DataReceived subscription and 1024-byte buffer
            // that ConnectSender sets up.
            sockSender = new ByteSocketClient();
            // The result of Connect is not checked here; IsConnected and IsSenderConnected report
            // the outcome.
            sockSender.Connect(sAddArr[0], sPort);

            ns = null;
        }

        private void sockRecv_DataReceived(string IP, string HostName, byte[] sData)
        {
            DataReceived(sData);
        }

        private void sockSender_DataReceived(ByteSocketClient sender, byte[] bData)
        {
            DataReceived(bData);
        }

        /// <summary>
        /// Common path for server and client data.
        /// </summary>
        private void DataReceived(byte[] bData)
        {
            if (bData == null)
                return;
            if (inputQueue == null)
                return;

            inputQueue.AddRange(bData);
            // Removes one trailing zero from the end of the whole queue after each append; for
            // example a chunk 0x41 0x42 0x00 leaves 0x41 0x42. Zeros inside the data, and a second
            // trailing zero, stay.
            if (inputQueue.Count > 0 && inputQueue[inputQueue.Count - 1] == 0)
                inputQueue.RemoveAt(inputQueue.Count - 1);

            LastReceivedByteDate = DateTime.UtcNow;
        }

        private void LoadSettings()
        {
            if (!(Settings is NetworkSettings))
                return;

            NetworkSettings ns = Settings as NetworkSettings;
            if (ns == null)
                return;

            string sPort = ns.LocalPort.ToString();

            // Before StartReceiving the server is null, so only remoteIP is updated here.
            if (sockReceiver != null)
                sockReceiver.Port = sPort;

            // Every load resets remoteIP to the controller address, including the load in each
            // StartReceiving, which drops an address learned from a connecting client.
            remoteIP = ns.ControllerIPAddress;

            ns = null;
        }
        #endregion private methods

        #region private vars
        private List<byte> inputQueue;
        private IChannelSettings settings;

        /// <summary>
        /// Target address for sends through the server; an empty value blocks Send.
        /// </summary>
        private string remoteIP = string.Empty;

        private ByteSocketServer sockReceiver;
        private ByteSocketClient sockSender;
        #endregion private vars
    }
}

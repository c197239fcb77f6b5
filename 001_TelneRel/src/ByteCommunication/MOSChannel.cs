/*
 * Listens on one of two MOS ports, LowerPort or UpperPort depending on IsLower, appends every
 * received chunk to a queue shared with the caller, and answers each chunk with the configured
 * AckCommand through the server. When a client connects, the handler opens a client socket back to
 * that address on the same port, and Send uses only that socket. IsLower and Settings must be set
 * before StartReceiving, because LoadSettings picks the port and the acknowledgement command at
 * that point.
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
    public class MOSChannel : IChannel
    {
        private ByteLogger byteLogger;
        /// <summary>
        /// A plain property: unlike the network channels, assigning it loads nothing;
        /// StartReceiving reads it.
        /// </summary>
        public IChannelSettings Settings { get; set; }

        #region IChannel members

        public bool LogVerbose { get; set; }

        #region IByteChannel members
        public bool Initialize(List<byte> inputQueue, ByteLogger byteLogger)
        {
            this.byteLogger = byteLogger;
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

            // The server must exist before LoadSettings sets its port.
            InitRecvSocket();
            LoadSettings();

            try
            {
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
            // Reports the server's connection state, not the client socket that Send uses.
            if (sockReceiver == null)
                return false;

            return sockReceiver.IsConnected;
        }

        /// <summary>
        /// This method stops receiving asynchronized.
        /// </summary>
        /// <returns></returns>
        public bool StopReceiving()
        {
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
            // Sending needs a connected client socket, which exists only after a client has
            // connected to the server.
            if (!sockSender.IsConnected)
                return false;
            if (command == null)
                return false;

            return Send(command.GetBytes());
        }

        /// <summary>
        /// Sends a command over the channel
        /// </summary>
        /// <param name="command"></param>
        /// <returns></returns>
        public bool Send(byte[] command)
        {
            if (command == null)
                return false;
            if (sockSender == null)
                return false;
            if (!sockSender.IsConnected)
                return false;
            if (command == null)
                return false;

            try
            {
                sockSender.Send(command);
            }
            catch (Exception e)
            {
                // Send errors are always logged, not only in verbose mode.
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error sending command " + e.Message);
                return false;
            }
            return true;
        }

        #region IDisposable members
        /// <summary>
        /// Dispose all resources when object is no longer needed.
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
            if (sockReceiver != null)
                return;

            sockReceiver = new ByteSocketServer();
            sockReceiver.DataReceived += new ByteSocketServer.DataReceivedEventHandler(sockRecv_DataReceived);
            sockReceiver.SocketClientConnected += new ByteSocketServer.SocketClientConnectedEventHandler(sockRecv_SocketClientConnected);
        }

        /// <summary>
        /// Only the server is closed; sockSender is kept, so if it still reports connected after a
        /// restart, a new connecting client does not get a new client socket.
        /// </summary>
        private bool DeInitRecvSocket()
        {
            if (sockReceiver == null)
                return true;

            sockReceiver.DataReceived -= new ByteSocketServer.DataReceivedEventHandler(sockRecv_DataReceived);
            sockReceiver.SocketClientConnected -= new ByteSocketServer.SocketClientConnectedEventHandler(sockRecv_SocketClientConnected);

            try
            {
                sockReceiver.Close();
            }
            catch (Exception e)
            {
                if (LogVerbose)
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error closing receiver socket: " + e.Message);
                return false;
            }
            finally
            {
                // Cleared even when Close throws, so the next start creates a new server.
                sockReceiver = null;
            }
            return true;
        }

        private void sockRecv_SocketClientConnected(Socket client)
        {
            if (sockSender != null && sockSender.IsConnected)
                return;
            if (client == null)
                return;

            if (Settings == null)
                return;

            MOSSettings ms = Settings as MOSSettings;
            if (ms == null)
                return;

            // IsLower true selects LowerPort (10540 by default) and false selects UpperPort
            // (10541); this is the same port the server listens on.
            ushort devPort = ms.LowerPort;
            if (!IsLower)
                devPort = ms.UpperPort;

            // The address is the part of the remote endpoint before the colon.
            string sAdd = client.RemoteEndPoint.ToString();
            string[] sAddArr = sAdd.Split(':');

            sockSender = new ByteSocketClient();
            // The result of Connect is not checked; Send tests IsConnected before using this
            // socket.
            sockSender.Connect(sAddArr[0], devPort.ToString());


            ms = null;
        }

        private void sockRecv_DataReceived(string IP, string HostName, byte[] sData)
        {
            if (sData == null)
                return;
            if (inputQueue == null)
                return;

            // Chunks are appended as they arrive, with no trailing-zero trimming and no timestamp.
            inputQueue.AddRange(sData);
            // One acknowledgement per received chunk, sent to the IP address reported by the
            // event.
            SendAck(IP);
        }

        /// <summary>
        /// Does nothing when no acknowledgement is configured or the server is not connected. Send
        /// errors are logged and swallowed so that receiving continues.
        /// </summary>
        private void SendAck(string sIp)
        {
            if (ack == null)
                return;
            if (sockReceiver == null)
                return;
            if (!sockReceiver.IsConnected)
                return;

            try
            {
                byte[] bData = ack.GetBytes();
                sockReceiver.Send(bData, sIp);
            }
            catch (Exception e)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error sending command " + e.Message);
            }
        }

        private void LoadSettings()
        {
            if (!(Settings is MOSSettings))
                return;

            MOSSettings ms = Settings as MOSSettings;
            if (ms == null)
                return;

            ushort sPort = ms.LowerPort;
            if (!IsLower)
                sPort = ms.UpperPort;

            if (sockReceiver != null)
                sockReceiver.Port = sPort.ToString();

            // The acknowledgement command is taken only here, so replacing AckCommand on the
            // settings object takes effect at the next StartReceiving.
            ack = ms.AckCommand;

            ms = null;
        }
        #endregion private methods

        #region private vars
        private List<byte> inputQueue;
        private ICommand ack;

        private ByteSocketServer sockReceiver;
        private ByteSocketClient sockSender;

        /// <summary>
        /// Read by LoadSettings and by the client-connected handler to choose between the two
        /// ports.
        /// </summary>
        public bool IsLower { get; set; }
        #endregion private vars
    }
}

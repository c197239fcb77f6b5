/*
 * Client-only channel that connects to ControllerIPAddress on ControllerPort and appends bytes
 * received on that connection to a queue shared with the caller. StartReceiving only creates the
 * client socket and subscribes to its data; nothing connects until Send runs. Each Send closes any
 * existing connection, dials again, waits up to about one second for the connection, then writes
 * the bytes. StopReceiving unsubscribes, closes and drops the client.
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
    public class SocketNetworkChannel : IByteChannel
    {
        private ByteLogger byteLogger;

        /// <summary>
        /// Assigning Settings refreshes the typed netSettings reference at once.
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

        public SocketNetworkChannel()
            : base()
        {
        }

        public bool LogVerbose { get; set; }

        public DateTime LastReceivedByteDate { get; private set; }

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

            // A Settings object of another type leaves netSettings unchanged.
            LoadSettings();

            // The client is created once and kept until StopReceiving clears it.
            if (sockSender == null)
            {
                sockSender = new ByteSocketClient();
                sockSender.ReceiveBufferSize = 1024;
                sockSender.DataReceived += new ByteSocketClient.DataReceivedEventHandler(sockSender_DataReceived);
            }

            return true;
        }

        /// <summary>
        /// Is socket channel connected (null always return false)
        /// </summary>
        /// <returns></returns>
        public bool IsConnected()
        {
            // Returns true as soon as StartReceiving has created the client, whether or not a
            // connection is open.
            if (sockSender == null)
                return false;

            return true;
        }

        /// <summary>
        /// This method stops receiving asynchronized.
        /// </summary>
        /// <returns></returns>
        public bool StopReceiving()
        {
            // Always returns true: close errors are swallowed and the client is dropped, so the
            // next StartReceiving creates a new one and subscribes again.
            try
            {
                if (sockSender != null)
                    sockSender.DataReceived -= new ByteSocketClient.DataReceivedEventHandler(sockSender_DataReceived);

                DisconnectSender();
            }
            catch (Exception) 
            { }
            finally
            {
                sockSender = null;            
            }

            return true;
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
            bool retVal = false;

            if (command == null)
                return retVal;
            if (sockSender == null)
                return retVal;
            if (command == null)
                return retVal;

            // Every send starts a new connection, because ConnectSender first closes any open one.
            if (!ConnectSender())
                return retVal;
            
            try
            {
                // Checks the connection again after each LibSystem.ShortWaitMsec(17) call and
                // stops waiting once more than one second has passed.
                DateTime TimeOut = DateTime.UtcNow;
                while (!sockSender.IsConnected)
                {
                    LibSystem.ShortWaitMsec(17);
                    if (DateTime.UtcNow.Subtract(TimeOut).TotalSeconds > 1)
                    {
                        break;
                    }
                }

                // A connection that is still not open after the wait gives false without a log
                // entry.
                if (!sockSender.IsConnected)
                    return false;

                sockSender.Send(command);
                retVal = true;
            }
            catch (Exception e)
            {
                // Errors are always logged, and retVal stays false.
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error sending command " + e.Message);
            }
            finally 
            { 
            }

            return retVal;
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
        /// <summary>
        /// Needs the client from StartReceiving and NetworkSettings from Settings; otherwise
        /// returns false without dialing.
        /// </summary>
        private bool ConnectSender()
        {
            if (sockSender == null)
                return false;

            if (netSettings == null)
                return false;

            if (sockSender.IsConnected)
                DisconnectSender();
            
            try
            {
                if (String.IsNullOrEmpty(netSettings.ControllerIPAddress))
                    return false;
            
                // ControllerPort is a ushort, so this test only rejects 0.
                if (netSettings.ControllerPort <= 0)
                    return false;

                if (!sockSender.Connect(netSettings.ControllerIPAddress, netSettings.ControllerPort.ToString()))
                    return false;
            }
            catch (Exception e)
            {
                // Connect exceptions are logged only in verbose mode.
                if (LogVerbose)
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error opening sending socket: " + e.Message);
                return false;
            }

            return true;
        }

        private void DisconnectSender()
        {
            try
            {
                if (sockSender != null)
                    sockSender.Close();
            }
            catch (Exception e)
            {
                if (LogVerbose)
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error closing sending socket: " + e.Message);
            }
        }

        private void sockSender_DataReceived(ByteSocketClient sender, byte[] bData)
        {
            DataReceived(bData);
        }

        private void DataReceived(byte[] bData)
        {
            if (bData == null)
                return;
            if (inputQueue == null)
                return;

            inputQueue.AddRange(bData);
            // Removes one trailing zero from the end of the whole queue after each append; for
            // example, appending 0x10 0x00 leaves 0x10. Zeros inside the data stay.
            if (inputQueue.Count > 0 && inputQueue[inputQueue.Count-1] == 0)
                inputQueue.RemoveAt(inputQueue.Count-1);

            LastReceivedByteDate = DateTime.UtcNow;
        }

        private void LoadSettings()
        {
            if (!(Settings is NetworkSettings))
                return;

            netSettings = Settings as NetworkSettings;
        }
        #endregion private methods

        #region private vars
        private List<byte> inputQueue;
        private IChannelSettings settings;

        /// <summary>
        /// Typed view of Settings, null until a NetworkSettings is assigned; ConnectSender fails
        /// while it is null.
        /// </summary>
        private NetworkSettings netSettings;

        private ByteSocketClient sockSender;
        #endregion private vars
    }
}

/*
 * Opens a SerialPort configured from SerialPortSettings and hands arriving data to the subclass
 * through AnalyzeSerialPortData. StartReceiving checks that Settings is present and valid, creates
 * the port if needed, attaches the DataReceived handler, refuses a port that is already open,
 * copies the settings onto the port, then opens it and empties both buffers. On Mono it also
 * starts a background thread that polls the port. StopReceiving detaches the handler, then closes,
 * disposes and nulls the port, so the next start builds a new SerialPort. Dispose closes and
 * disposes the port but leaves the field set.
 */
using System;
using System.IO.Ports;
using TelneRel.Logger;

namespace TelneRel.ByteCommunication
{
    /// <summary>
    /// Abstract class to support byte reception and sending to serial channels
    /// </summary>
    public abstract class AbstractSerialChannel : IChannel
    {
        /// <summary>
        /// Created by StartReceiving or InitializeSerialPort and set back to null by StopReceiving;
        /// subclasses read from it in AnalyzeSerialPortData.
        /// </summary>
        protected SerialPort serialPort;

        #region IChannel methods
        /// <summary>
        /// Get or set the status of verbose mode logging
        /// </summary>
        public bool LogVerbose { get; set; }

        /// <summary>
        /// This method starts receiving asynchronized.
        /// </summary>
        /// <returns></returns>
        public bool StartReceiving()
        {
            // Settings must be assigned before starting; a null value logs an error and returns
            // false before the port is touched.
            if (Settings == null)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Serial port settings not loaded.");
                return false;
            }
            
            // ValidateSettings rejects any object that is not SerialPortSettings, an empty port
            // name, and any numeric field that is zero or negative.
            if (!ValidateSettings())
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Serial port settings not valid.");
                return false;
            }

            if (serialPort == null)
                serialPort = new SerialPort();

            // The handler is attached before the open check; any earlier subscription is removed
            // first so the port never holds more than one.
            serialPort.DataReceived -= new SerialDataReceivedEventHandler(serialPort_DataReceived);
            serialPort.DataReceived += new SerialDataReceivedEventHandler(serialPort_DataReceived);

            // An open port means an earlier start already succeeded; this returns false, and the
            // handler stays attached exactly once.
            if (serialPort.IsOpen)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Serial port is already opened.");
                return false;
            }

            // Settings are copied only after the open check, because SerialPort does not allow
            // some properties, such as PortName, to change while the port is open.
            LoadSettings();

            try
            {
                serialPort.Open();
                // Emptying both buffers right after Open drops anything the driver already queued,
                // so the handler only sees data that arrives from now on.
                serialPort.DiscardInBuffer();
                serialPort.DiscardOutBuffer();
                // Mono's SerialPort never raises DataReceived: there a thread watches the port
                // and hands arriving bytes to the same handler.
                if (Type.GetType("Mono.Runtime") != null)
                    new System.Threading.Thread(WatchPort) { IsBackground = true }.Start(serialPort);
            }
            catch (Exception e)
            {
                // Open failures such as a busy or unknown port are logged only in verbose mode.
                // The port object stays in place with its handler attached and not open, so
                // StartReceiving can be called again.
                if (LogVerbose)
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error opening serial port: " + e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// True if device is connected
        /// </summary>
        /// <returns></returns>
        public bool IsConnected()
        {
            // Null means the channel was never started or has been stopped.
            if (serialPort == null)
                return false;
            return serialPort.IsOpen;
        }

        /// <summary>
        /// This method stops receiving asynchronized.
        /// </summary>
        /// <returns></returns>
        public bool StopReceiving()
        {
            // Stopping a channel that was never started, or was already stopped, counts as
            // success.
            if (serialPort == null)
                return true;

            // The handler is removed before the open check, so even a false return leaves no
            // handler on the port.
            serialPort.DataReceived -= new SerialDataReceivedEventHandler(serialPort_DataReceived);

            // This happens when StartReceiving created the port but Open failed; the port object
            // is kept and the method returns false.
            if (!serialPort.IsOpen)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Serial port is already closed.");
                return false;
            }

            try
            {
                serialPort.DiscardInBuffer();
                serialPort.DiscardOutBuffer();
                serialPort.Close();
                serialPort.Dispose();
                // Nulling the field makes the next StartReceiving create a new port. It also ends
                // the Mono watcher loop, which compares its own port with this field.
                serialPort = null;
            }
            catch (Exception e)
            {
                if (LogVerbose)
                    LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error closing serial port: " + e.Message);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Get or set Serial port settings
        /// </summary>
        public IChannelSettings Settings { get; set; }
        #endregion

        #region IDisposable methods
        /// <summary>
        /// Errors while closing are swallowed so that the port is still unsubscribed and disposed.
        /// </summary>
        public void Dispose()
        {
            if (serialPort != null)
            {
                try
                {
                    if (serialPort.IsOpen)
                    {
                        serialPort.DiscardInBuffer();
                        serialPort.DiscardOutBuffer();
                        serialPort.Close();
                    }
                }
                catch { }

                serialPort.DataReceived -= new SerialDataReceivedEventHandler(serialPort_DataReceived);
                serialPort.Dispose();
            }
        }
        #endregion

        public override string ToString()
        {
            return "Serial";
        }

        #region private methods
        /// <summary>
        /// Lets a subclass create the port before StartReceiving runs; StartReceiving then reuses
        /// it.
        /// </summary>
        protected void InitializeSerialPort()
        {
            if (serialPort == null)
                serialPort = new SerialPort();
        }

        private bool ValidateSettings()
        {
            // The type test also fails on null, so a missing Settings returns false here.
            if (!(Settings is SerialPortSettings))
                return false;

            SerialPortSettings settings = Settings as SerialPortSettings;
            if (settings == null)
                return false;
            if (String.IsNullOrEmpty(settings.PortName))
                return false;
            // Only the port name and these numeric fields are checked; parity, stop bits and
            // handshake go to LoadSettings unchecked.
            if (settings.BaudRate <= 0)
                return false;
            if (settings.DataBits <= 0)
                return false;
            if (settings.ReadTimeout <= 0)
                return false;
            if (settings.WriteTimeout <= 0)
                return false;
            if (settings.ReadBufferSize <= 0)
                return false;
            if (settings.WriteBufferSize <= 0)
                return false;

            return true;
        }

        /// <summary>
        /// SerialPort raises DataReceived on a secondary thread, so AnalyzeSerialPortData runs off
        /// the caller's thread.
        /// </summary>
        private void serialPort_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            AnalyzeSerialPortData();
        }

        /// <summary>
        /// Checks every 10 ms for waiting bytes. The loop stops once the port closes or the field
        /// no longer holds this port, for example after StopReceiving nulls it or a restart creates
        /// a new one, so an old thread never reads a newer port.
        /// </summary>
        private void WatchPort(object port)
        {
            SerialPort watched = (SerialPort)port;
            try
            {
                while (watched == serialPort && watched.IsOpen)
                {
                    // AnalyzeSerialPortData reads through the serialPort field; the local variable
                    // is used only for the exit test.
                    if (watched.BytesToRead > 0) AnalyzeSerialPortData();
                    System.Threading.Thread.Sleep(10);
                }
            }
            catch (Exception)
            {
                // The port was closed while it was being read.
            }
        }

        /// <summary>
        /// Abstract method in child class to analyze the serial port data buffer
        /// </summary>
        protected abstract void AnalyzeSerialPortData();

        /// <summary>
        /// In StartReceiving, ValidateSettings has already rejected other types, so the early
        /// returns only matter if this is called elsewhere.
        /// </summary>
        private void LoadSettings()
        {
            if (!(Settings is SerialPortSettings))
                return;

            SerialPortSettings settings = Settings as SerialPortSettings;
            if (serialPort == null)
                return;

            serialPort.PortName = settings.PortName;
            serialPort.BaudRate = settings.BaudRate;
            serialPort.Parity = settings.ParitySetting;
            serialPort.DataBits = settings.DataBits;
            serialPort.StopBits = settings.StopBitsSetting;
            serialPort.Handshake = settings.HandshakeSetting;
            serialPort.ReadTimeout = settings.ReadTimeout;
            serialPort.WriteTimeout = settings.WriteTimeout;
            serialPort.ReadBufferSize = settings.ReadBufferSize;
            serialPort.WriteBufferSize = settings.WriteBufferSize;
        }
        #endregion
    }
}

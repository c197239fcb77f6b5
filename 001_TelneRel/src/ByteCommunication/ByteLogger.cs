using System;
using System.Collections.Generic;
using System.IO.Ports;
using TelneRel.Functions;
using TelneRel.Functions.SystemInfo;
using TelneRel.Logger;

namespace TelneRel.ByteCommunication
{
    /// <summary>
    /// Gathers single bytes and hands them out in batches of at least MinNumBytesToLog.
    /// </summary>
    public class ByteLogger
    {
        /// <summary>
        /// Get or set the minimum number of bytes required to launch a loggin event
        /// </summary>
        public int MinNumBytesToLog { get; set; }

        /// <summary>
        /// Default class constructor.
        /// </summary>
        public ByteLogger()
        {
            byteList = new List<byte>();
            // With the default of 40, the event fires on every 40th byte and the buffer then
            // starts empty again.
            MinNumBytesToLog = 40;
        }

        #region public methods

        /// <summary>
        /// Add a new byte to be logged.
        /// </summary>
        /// <param name="b"></param>
        public void AddByte(byte b)
        {
            byteList.Add(b);
            if (byteList.Count < MinNumBytesToLog)
                return;

            // The same list instance is passed to subscribers and cleared right after, so a
            // handler that keeps the reference sees it emptied.
            if (LogBytes != null)
                LogBytes(byteList);

            // Bytes are dropped here even when nobody is subscribed to LogBytes.
            byteList.Clear();
        }

        #endregion

        #region events

        /// <summary>
        /// Event raised when enough bytes have been collected to be logged
        /// </summary>
        /// <param name="bytes">Collected bytes</param>
        public delegate void ByteLogEventHandler(List<byte> bytes);
        public event ByteLogEventHandler LogBytes;

        #endregion

        #region private vars
        private List<byte> byteList;

        #endregion private vars
    }
}

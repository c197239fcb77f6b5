// Stand-in for the GsmComm library's modem communication, which no registry serves: written from
// the SMS source's calls and the GSM 07.05/07.07 AT commands. It talks to the modem over
// System.IO.Ports.SerialPort, with the messages in PDU mode.
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Text.RegularExpressions;
using GsmComm.PduConverter;

namespace GsmComm.GsmCommunication
{
    /// <summary>The status of a stored message, numbered as AT+CMGL takes it in PDU mode.</summary>
    public enum PhoneMessageStatus
    {
        ReceivedUnread = 0,
        ReceivedRead = 1,
        StoredUnsent = 2,
        StoredSent = 3,
        All = 4
    }

    /// <summary>A message read from the modem's storage: its index there, status and PDU.</summary>
    public class DecodedShortMessage
    {
        public int Index { get; private set; }
        public PhoneMessageStatus Status { get; private set; }
        public SmsPdu Data { get; private set; }

        public DecodedShortMessage(int index, SmsPdu data, PhoneMessageStatus status)
        {
            Index = index;
            Data = data;
            Status = status;
        }
    }

    /// <summary>A GSM modem on a serial port.</summary>
    public class GsmCommMain
    {
        private readonly SerialPort port;
        private bool indicated;

        /// <param name="timeout">Milliseconds to wait for each line of an answer.</param>
        public GsmCommMain(string portName, int baudRate, int timeout)
        {
            port = new SerialPort(portName, baudRate) { ReadTimeout = timeout, WriteTimeout = timeout, NewLine = "\r" };
        }

        /// <summary>Opens the port and sets the modem up: no echo, PDU mode.</summary>
        public void Open()
        {
            port.Open();
            try
            {
                Command("AT");
                Command("ATE0");
                Command("AT+CMGF=0");
            }
            catch
            {
                port.Close();
                throw;
            }
        }

        public void Close()
        {
            if (port.IsOpen) port.Close();
        }

        public bool IsOpen()
        {
            return port.IsOpen;
        }

        /// <summary>The name of the network the modem is registered on; empty when none.</summary>
        public string GetCurrentOperator()
        {
            foreach (string line in Command("AT+COPS?"))
            {
                Match m = Regex.Match(line, "^\\+COPS: *\\d+,\\d+,\"([^\"]*)\"");
                if (m.Success) return m.Groups[1].Value;
            }
            return string.Empty;
        }

        /// <summary>The received signal strength, 0 to 31, or 99 when unknown.</summary>
        public int GetSignalQuality()
        {
            foreach (string line in Command("AT+CSQ"))
            {
                Match m = Regex.Match(line, "^\\+CSQ: *(\\d+),");
                if (m.Success) return int.Parse(m.Groups[1].Value);
            }
            return 99;
        }

        /// <summary>The stored messages of the status.</summary>
        public DecodedShortMessage[] ReadMessages(PhoneMessageStatus status)
        {
            List<DecodedShortMessage> messages = new List<DecodedShortMessage>();
            List<string> lines = Command("AT+CMGL=" + (int)status);
            for (int i = 0; i + 1 < lines.Count; i++)
            {
                Match m = Regex.Match(lines[i], "^\\+CMGL: *(\\d+),(\\d+),");
                if (m.Success)
                    messages.Add(new DecodedShortMessage(int.Parse(m.Groups[1].Value), SmsPdu.Decode(lines[++i]), (PhoneMessageStatus)int.Parse(m.Groups[2].Value)));
            }
            return messages.ToArray();
        }

        public void DeleteMessage(int index)
        {
            Command("AT+CMGD=" + index);
        }

        /// <summary>Asks the modem to announce each new message stored (+CMTI).</summary>
        public void EnableMessageNotifications()
        {
            Command("AT+CNMI=2,1,0,0,0");
        }

        /// <summary>Whether the modem has announced a new message since the last call.</summary>
        public bool MessageIndicated()
        {
            Drain();
            bool result = indicated;
            indicated = false;
            return result;
        }

        /// <summary>Sends the command and returns the lines of its answer up to OK; an error answer throws.</summary>
        private List<string> Command(string command)
        {
            Drain();
            port.Write(command + "\r");
            List<string> lines = new List<string>();
            while (true)
            {
                string line = port.ReadLine().Trim();
                if (line.Length == 0 || line == command || Note(line)) continue;
                if (line == "OK") return lines;
                if (line == "ERROR" || line.StartsWith("+CMS ERROR") || line.StartsWith("+CME ERROR"))
                    throw new InvalidOperationException(command + ": " + line);
                lines.Add(line);
            }
        }

        /// <summary>Reads what the modem has sent unasked, noting a new-message announcement.</summary>
        private void Drain()
        {
            if (port.BytesToRead > 0 && port.ReadExisting().Contains("+CMTI:")) indicated = true;
        }

        /// <summary>Notes an unsolicited new-message line; true when the line was one.</summary>
        private bool Note(string line)
        {
            if (!line.Trim().StartsWith("+CMTI:")) return false;
            indicated = true;
            return true;
        }
    }
}

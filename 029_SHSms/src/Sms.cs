using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Threading.Tasks;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;
using GsmComm.GsmCommunication;

namespace SHSms
{
    /// <summary>
    /// A source that reads the SMS stored in a GSM modem on a serial port: every timer tick in
    /// polling mode, else when the modem announces a new one. It raises a message for each SMS of
    /// the chosen status it has not raised before, the parts of a long one joined, and deletes
    /// them from the modem when MessageDelete is set.
    /// </summary>
    [Serializable]
    public class Sms : AbstractSource
    {
        [NonSerialized]
        private GsmCommMain modem;
        private bool readPending;
        private HashSet<string> seen = new HashSet<string>();
        private Dictionary<int, List<KeyValuePair<int, DecodedMessage>>> parts = new Dictionary<int, List<KeyValuePair<int, DecodedMessage>>>();
        private Color _color = Color.Transparent;
        private Image _avatar = null;

        public override string Name { get; set; }

        public override Color Color
        {
            get { return _color; }
            set { _color = value; }
        }

        public override Image Avatar
        {
            get { return _avatar; }
            set { _avatar = value; }
        }

        public override string TcpCommand { get; set; }

        public string PortName { get; set; }
        public int BaudRate { get; set; }

        /// <summary>Milliseconds to wait for each line of the modem's answer.</summary>
        public int Timeout { get; set; }

        /// <summary>The status of the stored SMS that are read.</summary>
        public PhoneMessageStatus MessageStatus { get; set; }

        /// <summary>Each SMS raised is deleted from the modem.</summary>
        public bool MessageDelete { get; set; }

        /// <summary>The sender's number shows only its last three digits.</summary>
        public bool HidePhoneNumber { get; set; }

        /// <summary>The SMS are read at every timer tick, not only when the modem announces one.</summary>
        public bool PollingMode { get; set; }

        public Sms()
            : base()
        {
            _avatar = Properties.Resources.sms;
            Name = PluginSingleton.GetDefaultName(GetKey());
            TcpCommand = "SMS";
            PortName = string.Empty;
            BaudRate = 9600;
            Timeout = 1000;
            MessageStatus = PhoneMessageStatus.ReceivedUnread;
        }

        public override string GetKey()
        {
            return "Sms";
        }

        public override string ToDisplay()
        {
            string s = GetKey() + " - " + Name;
            if (!string.IsNullOrEmpty(PortName)) s += " - " + PortName;
            return s;
        }

        public override int Match(string url)
        {
            return 0;
        }

        public override void Reset()
        {
            seen = new HashSet<string>();
            parts = new Dictionary<int, List<KeyValuePair<int, DecodedMessage>>>();
        }

        /// <summary>Whether the modem answers on the port.</summary>
        public bool IsOpen(string portName, int baudRate, int timeout)
        {
            return Ask(portName, baudRate, timeout, m => m.IsOpen(), false);
        }

        /// <summary>The network the modem is on; empty when it can't be asked.</summary>
        public string GetOperator(string portName, int baudRate, int timeout)
        {
            return Ask(portName, baudRate, timeout, m => m.GetCurrentOperator(), string.Empty);
        }

        /// <summary>The signal strength, 0 to 31; 0 when unknown.</summary>
        public int CheckSignal(string portName, int baudRate, int timeout)
        {
            int signal = Ask(portName, baudRate, timeout, m => m.GetSignalQuality(), 0);
            return signal > 31 ? 0 : signal;
        }

        private static T Ask<T>(string portName, int baudRate, int timeout, Func<GsmCommMain, T> question, T failed)
        {
            GsmCommMain m = new GsmCommMain(portName, baudRate, timeout);
            try
            {
                m.Open();
                return question(m);
            }
            catch (Exception)
            {
                return failed;
            }
            finally
            {
                m.Close();
            }
        }

        public override bool Start()
        {
            try
            {
                modem = new GsmCommMain(PortName, BaudRate, Timeout);
                modem.Open();
                if (!PollingMode) modem.EnableMessageNotifications();
            }
            catch (Exception ex)
            {
                if (modem != null) modem.Close();
                modem = null;
                LaunchPluginStatusChanged(new Status(Name + " - " + ex.Message, "SMS PORT NOT OPEN", DateTime.Now, ENUM_LogType.ERROR));
                return false;
            }
            readPending = true;
            IsRunning = true;
            LaunchStarted();
            return true;
        }

        public override bool Stop()
        {
            IsRunning = false;
            if (modem != null) modem.Close();
            modem = null;
            LaunchStopped();
            return true;
        }

        /// <summary>Reads the modem in polling mode, when forced, at the start, or when it has announced a new SMS.</summary>
        public override void Timer(bool bForceTimer)
        {
            if (!IsRunning || modem == null) return;
            IsDownloading = true;
            bool force = bForceTimer;
            Task.Run(() =>
            {
                try
                {
                    if (PollingMode || force || readPending || modem.MessageIndicated())
                        ReadSms();
                }
                catch (Exception ex)
                {
                    LaunchPluginStatusChanged(new Status(Name + " - " + ex.Message, "SMS READING FAILED", DateTime.Now, ENUM_LogType.ERROR));
                }
                finally
                {
                    IsDownloading = false;
                }
            });
        }

        private void ReadSms()
        {
            readPending = false;
            List<Message> fresh = new List<Message>();
            List<int> done = new List<int>();
            foreach (DecodedShortMessage stored in modem.ReadMessages(MessageStatus))
            {
                DecodedMessage sms = new DecodedMessage(stored);
                if (!seen.Add(stored.Index + "|" + sms.Sender + "|" + sms.Datetime.Ticks + "|" + sms.CompleteSms))
                    continue;
                List<KeyValuePair<int, DecodedMessage>> whole = new List<KeyValuePair<int, DecodedMessage>> { new KeyValuePair<int, DecodedMessage>(stored.Index, sms) };
                if (sms.IsConcatenated())
                {
                    if (!parts.TryGetValue(sms.SmsId, out whole))
                        parts[sms.SmsId] = whole = new List<KeyValuePair<int, DecodedMessage>>();
                    whole.Add(new KeyValuePair<int, DecodedMessage>(stored.Index, sms));
                    if (!sms.IsLastPartial) continue;
                    parts.Remove(sms.SmsId);
                }
                string phone = whole[0].Value.Sender;
                Message m = new Message();
                m.Id = whole[0].Key.ToString();
                m.Sender = HidePhoneNumber && phone.Length > 3 ? new string('*', phone.Length - 3) + phone.Substring(phone.Length - 3) : phone;
                m.Body = string.Concat(whole.Select(p => p.Value.CompleteSms));
                if (sms.Datetime != DateTime.MinValue) m.ReceivedDatetime = sms.Datetime.ToUniversalTime();
                fresh.Add(m);
                done.AddRange(whole.Select(p => p.Key));
            }
            LaunchTotalIncomingBegin(fresh.Count);
            foreach (Message m in fresh) LaunchMessage(m);
            if (MessageDelete)
                foreach (int index in done) modem.DeleteMessage(index);
            LaunchTotalIncomingEnd(fresh.Count);
        }
    }
}

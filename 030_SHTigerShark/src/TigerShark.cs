/*
 * Connects the SocialHub message flow to a TigerShark device over SNMP: ParseMessage turns an
 * incoming message into a quoted "RADIOTEXT" string and Send posts it as an SNMP SetRequest over
 * UDP to IPAddress and UdpPort, using WriteCommunity. ConnectSocket must run before Send, because
 * Send returns false while snmpSocket is null. Ping checks reachability separately with ICMP and
 * does not touch the socket. The settings properties are plain field wrappers that the panel reads
 * and writes.
 */
using System;
using System.Drawing;
using System.Text;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Globalization;
using SocialHubLibrary;

namespace SHTigerShark
{
    [Serializable]
    public class TigerShark : AbstractTarget
    {
        #region Constants
        /// <summary>
        /// Object identifier prefix; ParseMessage appends a suffix to it to build the full
        /// identifier passed to Send.
        /// </summary>
        private const string kSNMPTigerShark = "1.3.6.1.4.1.27295.2.1.";
        #endregion

        #region Attributes
        /// <summary>
        /// Stays null until ConnectSocket runs, which ParseMessage calls on each accepted message;
        /// Send refuses to run without it.
        /// </summary>
        private Socket snmpSocket;
        private Color _color = Color.Transparent;
        private Image _avatar = null;
        private string _ipAddress = string.Empty;
        private int _udpPort = 161;
        private string _readCommunity = "public";
        private string _writeCommunity = "private";
        #endregion

        #region Getter/Setter
        public override string Name
        {
            get; set;
        }
        public override Color Color
        {
            get
            {
                return _color;
            }
            set
            {
                _color = value;
            }
        }
        public override Image Avatar
        {
            get
            {
                return _avatar;
            }
            set
            {
                _avatar = value;
            }
        }
        public string IPAddress
        {
            get
            {
                return _ipAddress;
            }
            set
            {
                _ipAddress = value;
            }
        }
        public int UdpPort
        {
            get
            {
                return _udpPort;
            }
            set
            {
                _udpPort = value;
            }
        }
        public string ReadCommunity
        {
            get
            {
                return _readCommunity;
            }
            set
            {
                _readCommunity = value;
            }
        }
        public string WriteCommunity
        {
            get
            {
                return _writeCommunity;
            }
            set
            {
                _writeCommunity = value;
            }
        }
        #endregion

        #region Constructor and Destructor
        /// <summary>
        /// Reassigns the same defaults as the field initializers and takes Name from
        /// PluginSingleton, keyed by GetKey.
        /// </summary>
        public TigerShark() 
            : base()
        {
            //Set the defaults
            _avatar = Properties.Resources.Tshark_16x16;
            Name = PluginSingleton.GetDefaultName(GetKey());
            _ipAddress = string.Empty;
            _udpPort = 161;
            _readCommunity = "public";
            _writeCommunity = "private";
        }

        ~TigerShark()
        {
            if (_avatar != null) _avatar.Dispose();
            _avatar = null;
        }
        #endregion

        #region Public Methods
        public override string ToDisplay()
        {
            StringBuilder sb = new StringBuilder(GetKey());
            sb.Append(" - ").Append(Name);
            if (!string.IsNullOrEmpty(_ipAddress)) sb.Append(" - ").Append(_ipAddress);
            return sb.ToString();
        }
        public override string GetKey()
        {
            return "TigerShark";
        }
        /// <summary>
        /// Trims the address and gives CheckPing a limit of 4 retries; the counter starts at 0 and
        /// is passed by ref so the recursion can share it.
        /// </summary>
        public bool Ping(string ipAddress, int port)
        {
            if (string.IsNullOrEmpty(ipAddress)) return false;
            int i = 0;
            return CheckPing(ipAddress.Trim(), 4, ref i);
        }
        /// <summary>
        /// Returns false with sentMessage null on any missing input, empty IP, non-positive port,
        /// empty sender TcpCommand or exception; only a successful send hands over to the base
        /// implementation, which fills sentMessage.
        /// </summary>
        public override bool ParseMessage(ISource sender, IMessage message, out IMessage sentMessage)
        {
            //Default return value
            bool result = false;
            sentMessage = null;
            //Check the call parameter
            if (sender == null) return result;
            if (message == null) return result;
            if (string.IsNullOrEmpty(_ipAddress)) return result;
            if (_udpPort <= 0) return result;
            //Test if the message is for this target
            try
            {
                StringBuilder sb = new StringBuilder("RADIOTEXT, ");
                string s = sender.TcpCommand;
                if (string.IsNullOrEmpty(s)) return result;
                //Connect the target
                result = ConnectSocket();
                if (!result) return result;
                //Create the command structure
                sb.Append(TelneRel.VBLikeFunction.VBLikeFunction.Chr(0x22));
                //Append Sender
                bool flag;
                // Sender and body are appended back to back with no separator; either can be left
                // out through the sender's Hide flags.
                if (sender.HideSender == false)
                {
                    string sd = message.Sender;
                    if (!string.IsNullOrEmpty(sd)) sb.Append(sd);
                }
                //Append Body
                if (sender.HideBody == false)
                {
                    string b = message.Body;
                    // A non-empty BodyModified takes precedence over the plain Body.
                    if (!string.IsNullOrEmpty(message.BodyModified)) b = message.BodyModified;
                    if (!string.IsNullOrEmpty(b)) sb.Append(b);
                }
                //Check the length
                if (sb.Length > 63) sb.Remove(63, sb.Length - 63);
                sb.Append(TelneRel.VBLikeFunction.VBLikeFunction.Chr(0x22));
                //Send the Radio text
                flag = Send(kSNMPTigerShark + "6.3.1.0", sb.ToString(), 100);
                sb = null;
                // The send outcome is stored on the message itself and also becomes the method
                // result.
                message.Sent = flag;
                result = message.Sent;
            }
            catch
            {
                result = false;
            }
            if (result) return base.ParseMessage(sender, message, out sentMessage);
            return result;
        }
        #endregion

        #region Private Method
        private bool ConnectSocket()
        {
            //Create a new UDP Socket
            snmpSocket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);
            return true;
        }
        /// <summary>
        /// Each failed ping, with a 100 ms timeout, increments iTimes and recurses until iTimes
        /// exceeds iMaxTimes. With a limit of 4, that means up to five attempts, ending when the
        /// counter reaches 5. Any exception returns false at once.
        /// </summary>
        private bool CheckPing(string sIp, int iMaxTimes, ref int iTimes)
        {
            if (string.IsNullOrEmpty(sIp)) return false;
            try
            {
                using (Ping pingSender = new Ping())
                {
                    PingReply reply = pingSender.Send(sIp, 100);
                    if (reply.Status == IPStatus.Success)
                    {
                        return true;
                    }
                    else
                    {
                        iTimes++;
                        if (iTimes > iMaxTimes) return false;
                        return (CheckPing(sIp, iMaxTimes, ref iTimes));
                    }
                }
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Returns true once SendTo completes without throwing; no reply is read.
        /// </summary>
        private bool Send(string sCommand, string sMessage, int iTimeout)
        {
            if (snmpSocket == null) return false;
            if (string.IsNullOrEmpty(sCommand)) return false;
            if (string.IsNullOrEmpty(_ipAddress)) return false;
            try
            {
                int ilRetLen = 0;
                // The message text is encoded with the ANSI code page of the current UI culture,
                // so the bytes on the wire depend on the machine's language settings.
                int iLanguage = CultureInfo.CurrentUICulture.TextInfo.ANSICodePage;
                // ilRetLen is filled by the request builder and then used as the byte count passed
                // to SendTo.
                byte[] Req = SNMP.CreateSMNPRequest(SNMP_TYPE.SetRequest, _writeCommunity, sCommand, SNMP_TYPE.OctetString, Encoding.GetEncoding(iLanguage).GetBytes(sMessage), ref ilRetLen);
                // An IP string that is not valid makes Parse throw, which the catch below turns
                // into false.
                IPEndPoint iep2 = new IPEndPoint(System.Net.IPAddress.Parse(_ipAddress), _udpPort);
                if (iep2 == null) return false;
                snmpSocket.SendTimeout = iTimeout;
                int k = snmpSocket.SendTo(Req, ilRetLen, SocketFlags.None, iep2);
            }
            catch
            {
                return false;
            }
            return true;
        }
        #endregion
    }
}

/*
 * Forwards incoming social messages to a remote endpoint over TCP, and asks that endpoint to
 * withdraw them. Every outgoing frame has the same layout: byte 0xFE, encoded command text, then
 * byte 0xFF. ParseMessage fills the parentheses with KEY=value fields, each ending in 0xFC. The
 * shared client field is created once in the constructor and connected on demand by ConnectSocket
 * before each send. The bSending flag makes the shared receive handler ignore replies during a
 * send. Ping and GetInfo probe any host on their own and never touch the shared client.
 */
using TelneRel.Functions.SystemInfo;
using TelneRel.Network;
using SocialHubLibrary;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Text;
using System.Windows.Forms;

namespace SHLiveCGBroadcast
{
    [Serializable]
    public class LiveCGBroadcast : AbstractTarget
    {
        /// <summary>
        /// Shared socket used by ParseMessage and both command-based WithdrawsMessage overloads.
        /// InitSocket creates it and DeInitSocket sets it to null, after which ParseMessage returns
        /// false.
        /// </summary>
        ByteSocketClient client;
        /// <summary>
        /// Set only inside ParseMessage, from just before the frame is built until the finally
        /// block. SocketClient_DataReceived drops any data that arrives while it is true.
        /// </summary>
        bool bSending = false;
        Color _color = Color.Transparent;
        public override string Name { get; set; }
        public override Color Color {
            get { return _color; }
            set { _color = value; }
        }
        Image _avatar = null;
        public override Image Avatar
        {
            get { return _avatar; }
            set { _avatar = value; }
        }

        public string IpAddress { get; set; }
        public int Port { get; set; }

        /// <summary>
        /// 65001 is the UTF-8 code page. GetEncodingCode replaces a value of zero or below with the
        /// system default, so any positive code page is used as is.
        /// </summary>
        int _codePageEncoding = 65001;
        public int CodePageEnconding
        {
            get { return _codePageEncoding; }
            set { _codePageEncoding = value; }
        }

        /// <summary>
        /// Sets loopback and port 202 as defaults and creates the socket, but does not connect it.
        /// Connecting is left to ConnectSocket on first use.
        /// </summary>
        public LiveCGBroadcast()
            : base()
        {
            _avatar = Properties.Resources.LiveCGBroadcast;
            Name = PluginSingleton.GetDefaultName(GetKey());
            IpAddress = "127.0.0.1";
            Port = 202;

            InitSocket();
        }
        /// <summary>
        /// Releases the avatar image and closes and unsubscribes the shared socket when the object
        /// is collected.
        /// </summary>
        ~LiveCGBroadcast()
        {
            if (_avatar != null)
                _avatar.Dispose();
            _avatar = null;

            DeInitSocket();
        }

        /// <summary>
        /// Resolves the code page used for every encode and decode. A non-positive setting falls
        /// back to the ANSI code page of the default input language's culture.
        /// </summary>
        private int GetEncodingCode()
        {
            int iCode = _codePageEncoding;
            if (iCode <= 0)
                iCode = System.Windows.Forms.InputLanguage.DefaultInputLanguage.Culture.TextInfo.ANSICodePage;
            return iCode;
        }

        /// <summary>
        /// Uses a private, short-lived client rather than the shared field. It sends a GETINFO
        /// frame, waits one second and closes. It returns true only if a reply whose inner text
        /// starts with GETINFO arrived in that time.
        /// </summary>
        private bool GetInfoFromCG(string sIp, int iPort)
        {
            string sCommand = "GETINFO";
            bool bSend = false;

            if (string.IsNullOrEmpty(sIp)) return bSend;
            if (iPort <= 0) return bSend;

            try
            {
                ByteSocketClient client = new ByteSocketClient();
                bool bReplyArrived = false;

                client.DataReceived += new ByteSocketClient.DataReceivedEventHandler((ByteSocketClient sender, byte[] bData) =>
                {
                    if (bData == null) return;

                    if (bData.Length < 2) return;
                    string sReply = Encoding.GetEncoding(GetEncodingCode()).GetString(bData);
                    if (string.IsNullOrEmpty(sReply)) return;

                    if (sReply.Length < 2) return;
                    // Drops the first and last decoded character, where the frame markers sit. For
                    // a 6-character reply, Substring(1, 4) keeps characters 1 to 4.
                    string sReplyCommand = sReply.Substring(1, sReply.Length - 2);
                    if (!sReplyCommand.StartsWith(sCommand)) return;

                    bReplyArrived = true;
                });

                try
                {
                    if (!client.IsConnected)
                    {
                        // If Connect throws, the catch below returns the current bSend, which is
                        // still false.
                        bSend = client.Connect(sIp, iPort.ToString());
                        LibSystem.ShortWaitMsec(100);
                    }
                }
                catch
                {
                    return bSend;
                }
                
                StringBuilder cmd = new StringBuilder();
                cmd.Append(sCommand).Append("(");
                // sIp is already known to be non-empty here, so the IPADDRESS field is always
                // added. Its value is this machine's first IPv4 address from LocalIPAddress, not
                // sIp.
                if (!string.IsNullOrEmpty(sIp)) cmd.Append("IPADDRESS=").Append(LocalIPAddress());
                cmd.Append(")");

                List<byte> data = new List<byte>();
                data.Add(0xFE);
                data.AddRange(Encoding.GetEncoding(GetEncodingCode()).GetBytes(cmd.ToString()));
                data.Add(0xFF);

                client.Send(data.ToArray());
                cmd = null; data = null;

                // This one-second pause is the only window in which bReplyArrived can become true,
                // because the result is read after the client is closed.
                LibSystem.ShortWaitMsec(1000);
                try
                {
                    if (client != null && client.IsConnected)
                        client.Close();
                }
                catch { client = null; }
                // The result depends only on whether a matching reply arrived, not on whether
                // Connect reported success.
                bSend = bReplyArrived;
            }
            catch { bSend = false; }

            return bSend;
        }
        /// <summary>
        /// Sends one ICMP echo with a 100 ms timeout and calls itself after each failure. iTimes
        /// counts the failures. With iMaxTimes 4, failures 1 to 4 retry and the fifth makes iTimes
        /// 5, so at most five pings are sent before it returns false. Any exception returns false
        /// at once.
        /// </summary>
        private bool CheckPing(string sIp, int iMaxTimes, ref int iTimes)
        {
            if (string.IsNullOrEmpty(sIp)) return false;

            try
            {
                using (Ping ping = new Ping())
                {
                    PingReply pingReply = ping.Send(sIp, 100);
                    if (pingReply.Status == IPStatus.Success)
                    {
                        return true;
                    }
                    else
                    {
                        iTimes++;
                        if (iTimes > iMaxTimes) return false;
                        return CheckPing(sIp, iMaxTimes, ref iTimes);
                    }
                }
            }
            catch { return false; }
        }

        /// <summary>
        /// Connects the shared client only when it is not connected yet. The result is the client's
        /// IsConnected state after the attempt. An already-connected client returns true with no
        /// new Connect, and a thrown Connect still falls through to that check.
        /// </summary>
        private bool ConnectSocket()
        {
            bool bConnect = false;

            if (string.IsNullOrEmpty(IpAddress)) return bConnect;
            if (Port <= 0) return bConnect;
            if (client == null) return bConnect;

            try
            {
                if (!client.IsConnected)
                {
                    bConnect = client.Connect(IpAddress, Port.ToString());
                    LibSystem.ShortWaitMsec(100);
                }
            }
            catch { bConnect = false; }

            bConnect = client.IsConnected;
            return bConnect;
        }
        /// <summary>
        /// Closes the connection but keeps the client object, so a later ConnectSocket can
        /// reconnect it. Errors from Close are swallowed.
        /// </summary>
        private void DisconnectSocket()
        {
            try
            {
                if (client != null && client.IsConnected)
                    client.Close();
            }
            catch { }
        }

        /// <summary>
        /// Tears down any existing client first, so only one client with one DataReceived
        /// subscription exists at a time.
        /// </summary>
        private void InitSocket()
        {
            if (client != null)
                DeInitSocket();

            client = new ByteSocketClient();
            client.DataReceived += new ByteSocketClient.DataReceivedEventHandler(SocketClient_DataReceived);
        }
        /// <summary>
        /// Handles replies on the shared socket outside of sends. It strips the frame markers and
        /// logs RECV for an exact, case-sensitive "OK" and ERROR for anything else. It then closes
        /// the connection, so the next send has to reconnect.
        /// </summary>
        private void SocketClient_DataReceived(ByteSocketClient sender, byte[] bData)
        {
            if (bSending) return;
            
            if (bData == null) return;

            if (bData.Length < 2) return;
            string sData = Encoding.GetEncoding(GetEncodingCode()).GetString(bData);
            if (string.IsNullOrEmpty(sData)) return;
            
            if (sData.Length < 2) return;
            string sCommand = sData.Substring(1, sData.Length - 2);
            if (string.Compare(sCommand, "OK") == 0)
                Console.WriteLine("RECV " + sCommand);
            else
                Console.WriteLine("ERROR " + sCommand);
            
            DisconnectSocket();
        }
        /// <summary>
        /// Removing a freshly created delegate works because delegates for the same method and
        /// target compare equal. The finally block nulls client even if Close throws.
        /// </summary>
        private void DeInitSocket()
        {
            if (client == null) return;

            try
            {
                client.Close();
                client.DataReceived -= new ByteSocketClient.DataReceivedEventHandler(SocketClient_DataReceived);
            }
            catch { }
            finally { client = null; }
        }

        /// <summary>
        /// Produces "LiveCGBroadcast - &lt;Name&gt;", with " - &lt;IpAddress&gt;" appended only
        /// when the address is non-empty.
        /// </summary>
        public override string ToDisplay()
        {
            StringBuilder sb = new StringBuilder(GetKey());
            sb.Append(" - ").Append(Name);
            if (!string.IsNullOrEmpty(IpAddress)) sb.Append(" - ").Append(IpAddress);
            return sb.ToString();
        }
        public override string GetKey()
        {
            return "LiveCGBroadcast";
        }

        /// <summary>
        /// Returns false without sending when the client, sender, message or sender's TcpCommand is
        /// missing, or when the connection fails. On a successful send, the final result and
        /// sentMessage come from the base implementation.
        /// </summary>
        public override bool ParseMessage(ISource sender, IMessage message, out IMessage sentMessage)
        {
            bool bOK = false;
            sentMessage = null;

            if (client == null) return bOK;
            if (sender == null) return bOK;
            if (message == null) return bOK;

            try
            {
                string sCommand = sender.TcpCommand;
                if (string.IsNullOrEmpty(sCommand)) return bOK;
           
                bOK = ConnectSocket();
                if (!bOK) return bOK;

                Encoding enconding = Encoding.GetEncoding(GetEncodingCode());
                if (enconding == null) return bOK;

                bSending = true;

                // The command is uppercased, so a TcpCommand of "tweet" opens the frame as
                // "TWEET(".
                byte[] COMMAND = enconding.GetBytes(sCommand.ToUpper());
                byte[] ID = null;
                byte[] SENDER = null;
                byte[] IMAGE = null;
                byte[] BODY = null;

                // Each field is optional: ID needs a non-empty Id, and the Hide flags on the
                // source suppress the sender, image and body fields.
                if (!string.IsNullOrEmpty(message.Id))
                {
                    ID = enconding.GetBytes("ID=" + message.Id);
                }

                if (!sender.HideSender)
                {
                    string sSender = message.Sender;
                    if (!string.IsNullOrEmpty(sSender)) SENDER = enconding.GetBytes("SENDER=" + sSender);
                }

                if (!sender.HideImage)
                {
                    string sImage = GetAttachmentImageBase64(sender, message);
                    if (!string.IsNullOrEmpty(sImage)) IMAGE = enconding.GetBytes("IMAGE=" + sImage);
                }

                if (!sender.HideBody)
                {
                    string sBody = message.Body;
                    // A non-empty BodyModified takes precedence over Body.
                    if (!string.IsNullOrEmpty(message.BodyModified)) sBody = message.BodyModified;
                    if (!string.IsNullOrEmpty(sBody)) BODY = enconding.GetBytes("MESSAGE=" + sBody);
                }

                // Example with Id "7" and body "hi": 0xFE, "CMD(", "ID=7", 0xFC, "MESSAGE=hi",
                // 0xFC, ")", 0xFF. Every field, including the last one, is followed by 0xFC.
                List<byte> data = new List<byte>();
                data.Add(0xFE);
                data.AddRange(COMMAND);
                data.AddRange(enconding.GetBytes("("));
                if (ID != null)
                {
                    data.AddRange(ID);
                    data.Add(0xFC);
                }
                if (SENDER != null)
                {
                    data.AddRange(SENDER);
                    data.Add(0xFC);
                }
                if (IMAGE != null)
                {
                    data.AddRange(IMAGE);
                    data.Add(0xFC);
                }
                if (BODY != null)
                {
                    data.AddRange(BODY);
                    data.Add(0xFC);
                }
                data.AddRange(enconding.GetBytes(")"));
                data.Add(0xFF);

                COMMAND = null; ID = null; 
                SENDER = null; IMAGE = null; BODY = null;

                client.Send(data.ToArray());
                
                data = null; enconding = null;

                // Sent is marked true only when Send returns without throwing. Any exception
                // leaves bOK false and skips the base call.
                message.Sent = true; bOK = message.Sent;
            }
            catch { bOK = false; }
            finally
            {
                // Runs on every exit from the try, including the early return after a failed
                // connect and any exception, so replies are never left suppressed.
                bSending = false;
            }

            if (bOK)
                return base.ParseMessage(sender, message, out sentMessage);
            else
                return bOK;
        }

        /// <summary>
        /// Trims the address and lets CheckPing make up to five ICMP attempts.
        /// </summary>
        public bool Ping(string ipAddress, int port)
        {
            if (string.IsNullOrEmpty(ipAddress)) return false;

            int iTimes = 0;
            return CheckPing(ipAddress.Trim(), 4, ref iTimes);
        }
        /// <summary>
        /// Trims the address and runs the GETINFO round trip on a separate connection.
        /// </summary>
        public bool GetInfo(string ipAddress, int port)
        {
            if (string.IsNullOrEmpty(ipAddress)) return false;

            return GetInfoFromCG(ipAddress.Trim(), port);
        }

        /// <summary>
        /// Collects the distinct, non-empty TcpCommand values of the Sent messages in first-seen
        /// order. It sends them, as stored and without uppercasing, in one frame. For commands
        /// TWEET, FB, TWEET the text is "SOCIAL(REMOVEALL=TWEET|FB)". With no commands it is
        /// "SOCIAL(REMOVEALL=)".
        /// </summary>
        public override bool WithdrawsMessage()
        {
            bool bOK = false;
            if (this.Sent == null) return bOK;

            try
            {
                bOK = ConnectSocket();
                if (!bOK) return bOK;

                List<string> tcpCommands = new List<string>();
                for (int index = 0; index < Sent.Count; index++)
                {
                    IMessage message = Sent[index];
                    if (message == null) continue;
                    ISource source = message.GetSource();
                    message = null;
                    if (source == null) continue;
                    string sCommand = source.TcpCommand;
                    source = null;
                    if (string.IsNullOrEmpty(sCommand)) continue;
                    if (tcpCommands.Contains(sCommand)) continue;
                    tcpCommands.Add(sCommand);
                }

                StringBuilder sSendData = new StringBuilder();
                sSendData.Append("SOCIAL").Append("(");
                sSendData.Append("REMOVEALL=");
                for (int index = 0; index < tcpCommands.Count; index++)
                {
                    string sCommand = tcpCommands[index];
                    if (string.IsNullOrEmpty(sCommand)) continue;
                    // A separator goes before every entry except the first. The list holds only
                    // non-empty strings, so the skip above never shifts the separators.
                    if (index != 0) sSendData.Append("|");
                    sSendData.Append(sCommand);
                }
                sSendData.Append(")");

                List<byte> data = new List<byte>();
                data.Add(0xFE);
                data.AddRange(Encoding.GetEncoding(GetEncodingCode()).GetBytes(sSendData.ToString()));
                data.Add(0xFF);

                client.Send(data.ToArray());
                
                data = null; sSendData = null;
                tcpCommands = null;

                bOK = true;
            }
            catch { bOK = false; }
            finally { }

            return bOK;
        }
        /// <summary>
        /// Same frame as the parameterless overload, but it keeps only commands equal to
        /// sourceCommand when case is ignored. The Contains check removes exact duplicates only.
        /// </summary>
        public override bool WithdrawsMessage(string sourceCommand)
        {
            bool bOK = false;
            if (this.Sent == null) return bOK;

            try
            {
                bOK = ConnectSocket();
                if (!bOK) return bOK;
                
                List<string> tcpCommands = new List<string>();
                for (int index = 0; index < Sent.Count; index++)
                {
                    IMessage message = Sent[index];
                    if (message == null) continue;
                    ISource source = message.GetSource();
                    message = null;
                    if (source == null) continue;
                    string sCommand = source.TcpCommand;
                    source = null;
                    if (string.IsNullOrEmpty(sCommand)) continue;
                    if (string.Compare(sCommand, sourceCommand, true) != 0) continue;
                    if (tcpCommands.Contains(sCommand)) continue;
                    tcpCommands.Add(sCommand);
                }

                StringBuilder sSendData = new StringBuilder();
                sSendData.Append("SOCIAL").Append("(");
                sSendData.Append("REMOVEALL=");
                for (int index = 0; index < tcpCommands.Count; index++)
                {
                    string sCommand = tcpCommands[index];
                    if (string.IsNullOrEmpty(sCommand)) continue;
                    if (index != 0) sSendData.Append("|");
                    sSendData.Append(sCommand);
                }
                sSendData.Append(")");

                List<byte> data = new List<byte>();
                data.Add(0xFE);
                data.AddRange(Encoding.GetEncoding(GetEncodingCode()).GetBytes(sSendData.ToString()));
                data.Add(0xFF);

                client.Send(data.ToArray());
                
                data = null; sSendData = null;
                tcpCommands = null;

                bOK = true;
            }
            catch { bOK = false; }
            finally { }

            return bOK;
        }
        /// <summary>
        /// Sends nothing. It returns true whenever Sent and message are both non-null.
        /// </summary>
        public override bool WithdrawsMessage(IMessage message)
        {
            bool bOK = false;
            if (this.Sent == null) return bOK;
            if (message == null) return bOK;

            bOK = true;
            return bOK;
        }
        /// <summary>
        /// Returns the first IPv4 address in this host's DNS entry, or an empty string if there is
        /// none. DNS exceptions reach the caller, and GetInfoFromCG's outer catch turns them into
        /// false.
        /// </summary>
        public string LocalIPAddress()
        {
            string address = string.Empty;
            IPHostEntry host;
            host = Dns.GetHostEntry(Dns.GetHostName());
            foreach (IPAddress ip in host.AddressList)
            {
                if (ip.AddressFamily == AddressFamily.InterNetwork)
                {
                    address = ip.ToString();
                    break;
                }
            }
            return address;
        }
    }
}

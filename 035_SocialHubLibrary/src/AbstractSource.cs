using System;
using System.Data;
using System.Data.Common;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Xml.Serialization;

using TelneRel;
using TelneRel.Functions;

namespace SocialHubLibrary
{
    [Serializable]
    [Bindable(true)]
    public abstract class AbstractSource : ISource
    {
        #region ISource Members

        private NWGuid _guid;
        private SortBindingSourceList<IMessage> _incoming;
        private bool _isRunning = false;
        private int _unreadCount = 0;
        private bool _isDownloading = false;

        public abstract string Name { get; set; }
        /// <summary>Define the default color to create on the the first time in settings.xml</summary>
        [XmlIgnore]
        public abstract Color Color { get; set; }
        [XmlIgnore()]
        public abstract Image Avatar { get; set; }

        public abstract string TcpCommand { get; set; }

        public abstract int Match(string url);

        
        public abstract string ToDisplay();

        public abstract bool Start();

        public abstract bool Stop();

        public abstract string GetKey();

        public abstract void Reset();

        public abstract void Timer(bool bForceTimer);



        public event OnMessageSourceTotalEventHandler OnMessageArrivedBegin;
        public event OnMessageSourceTotalEventHandler OnMessageArrivedEnd;
        public event OnMessageSourceArrivedEventHandler OnMessageArrived;
        public event OnSourceStartedEventHandler OnSourceStarted;
        public event OnSourceStoppedEventHandler OnSourceStopped;
        public event PropertyChangedEventHandler PropertyChanged;
        public event OnPluignStatusChangedHandler OnPluignStatusChanged;

        #endregion

        #region Properties

        public NWGuid Guid { get { return _guid; } set { _guid = value; } }
        public SortBindingSourceList<IMessage> Incoming { get { return _incoming; } set { _incoming = value; } }

        public virtual bool MergeAvatar { get; set; }
        public virtual Anchor MergeAvatarPosition { get; set; }
        public virtual ImageScale MergeAvatarScale { get; set; }
        public virtual bool HideImage { get; set; }
        public virtual bool HideSender { get; set; }
        public virtual bool HideBody { get; set; }

        public virtual bool IsRunning
        {
            get { return _isRunning; }
            protected set 
            {
                if (_isRunning == value)
                    return; 
                
                _isRunning = value;
                if (PropertyChanged != null)
                    PropertyChanged(_isRunning, new PropertyChangedEventArgs("IsRunning"));
            }
        }

        [XmlIgnore]
        public virtual int UnreadCount
        {
            get { return _unreadCount; }
            set
            {
                if (_unreadCount == value)
                    return;

                _unreadCount = value; 
                if (PropertyChanged != null)
                    PropertyChanged(_unreadCount, new PropertyChangedEventArgs("UnreadCount"));
            }
        }

        [XmlIgnore]
        public virtual bool IsDownloading
        {
            get { return _isDownloading; }
            set
            {
                if (_isDownloading == value)
                    return;

                _isDownloading = value;
                LaunchCGCollect();

                if (PropertyChanged != null)
                    PropertyChanged(_isDownloading, new PropertyChangedEventArgs("IsDownloading"));
            }
        }

        #endregion

        #region Init Methods

        public AbstractSource()
        {
            _guid = new NWGuid();
            _incoming = new SortBindingSourceList<IMessage>();

            MergeAvatarPosition = Anchor.BottomLeft;
            MergeAvatarScale = ImageScale.NoScale;
        }

        ~AbstractSource()
        {
            if (_incoming != null)
                _incoming.Clear();

            _incoming = null;
        }

        #endregion

        #region Instance Methods

        /// <summary>Add message to Incoming message List, It will verify if the message already exist.</summary>
        /// <returns>It returns true if Added, and false not.(can be null or exist)</returns>
        public virtual bool AddMessage(IMessage message)
        {
            bool bReturn = false;

            if (message == null)
                return bReturn;

            if (_incoming == null)
                return bReturn;

            if (_incoming.Contains(message))
                return bReturn;

            _incoming.Add(message);
            message.PropertyChanged += new PropertyChangedEventHandler(Message_PropertyChanged);
            SetUnread();

            bReturn = true;
            return bReturn;
        }

        public virtual bool RemoveMessage(IMessage message)
        {
            bool bReturn = false;

            if (message == null)
                return bReturn;

            if (_incoming == null || !_incoming.Any())
                return bReturn;

            foreach (IMessage m in _incoming)
            {
                if (m == null)
                    continue;

                if (!m.Guid.Equals(message.Guid))
                    continue;

                m.PropertyChanged -= new PropertyChangedEventHandler(Message_PropertyChanged);
                _incoming.Remove(m);
                SetUnread();

                bReturn = true;
                break;
            }

            return bReturn;
        }

        public virtual IMessage CreateRemoteMessage(string avatar, string sender, string message, string attachment, string extension, string datetime, string useragent)
        {
            Message m = null;
            string sAttachment = string.Empty;
            if (!string.IsNullOrEmpty(attachment))
            {
                Uri attachmentUri = null;
                if (Uri.TryCreate(attachment, UriKind.Absolute, out attachmentUri))
                    sAttachment = attachmentUri.ToString();
            }

            m = new Message();
            m.Sender = sender;
            m.Body = message;
                
            #region Datetime

            DateTime dtMsg = DateTime.UtcNow;
            if (!string.IsNullOrEmpty(datetime) )
            {
                string[] sdates = datetime.Split(new string[] { ", " }, StringSplitOptions.RemoveEmptyEntries);
                if (sdates != null && sdates.Length == 2)
                    datetime = sdates[1] + " " + sdates[0];

                sdates = null;
            }

            if (DateTime.TryParse(datetime, out dtMsg))
                m.ReceivedDatetime = dtMsg.ToUniversalTime();
            else
                m.ReceivedDatetime = DateTime.UtcNow;
            #endregion


            #region Avatar

            Image pic = null;
            if (!string.IsNullOrEmpty(avatar))
                pic = GetPicture(avatar, useragent);

            m.Picture = pic;
            
            #endregion

            m.SetSource(this);

            return m;
        }

        /// <summary>
        ///  Get Key for this instance 
        /// </summary>
        public override string ToString()
        {
            return GetKey();
        }
        #endregion

        #region Protected Methods

        protected bool CheckInternetConnection()
        {
            bool bConnected = NetworkInterface.GetIsNetworkAvailable();

            if (!bConnected)
                return bConnected;

            int Desc;
            bConnected = InternetGetConnectedState(out Desc, 0);

            return bConnected;
        }

        protected void LaunchPluginStatusChanged(Status s)
        {
            if (OnPluignStatusChanged != null)
                OnPluignStatusChanged(this, s);
        }

        protected void LaunchTotalIncomingBegin(int iTotal)
        {
            if (OnMessageArrivedBegin != null)
                OnMessageArrivedBegin(this, iTotal);
        }

        protected void LaunchTotalIncomingEnd(int iTotal)
        {
            if (OnMessageArrivedEnd != null)
                OnMessageArrivedEnd(this, iTotal);
        }

        protected void LaunchMessage(IMessage message)
        {
            if (message == null)
                return;

            message.SetSource(this);

            if (message.ReceivedDatetime == DateTime.MinValue)
                message.ReceivedDatetime = DateTime.UtcNow;
            
            if (OnMessageArrived != null)
                OnMessageArrived(this, message);

            SetUnread();

            TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1);
        }

        protected void LaunchStarted()
        {
            if (OnSourceStarted != null)
                OnSourceStarted(this);
        }

        protected void LaunchStopped()
        {
            if (OnSourceStopped != null)
                OnSourceStopped(this);
        }

        #endregion

        #region Private/Static Methods

        private static int iGCCollectCounter = 0;
        private static int iCGCollectBreak = 40;
        private static void LaunchCGCollect()
        {
            try
            {
                iGCCollectCounter++;

                if (iGCCollectCounter > 536870911)
                    iGCCollectCounter = 0;

                if ((iGCCollectCounter % iCGCollectBreak) == 0)
                    GC.Collect();
            }
            catch
            {
            }
        }

        public static byte[] ImageToByteArray(Image imageIn)
        {
            byte[] b = null;

            if (imageIn == null)
                return b;

            try
            {
                using (MemoryStream ms = new MemoryStream())
                {
                    imageIn.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                    b = ms.ToArray();
                    ms.Close();
                }
            }
            catch
            {
                b = null;
            }

            return b;
        }

        public static Image ByteArrayToImage(byte[] byteArrayIn)
        {
            Image img = null;
            
            if (byteArrayIn == null)
                return img;

            try
            {
                using (MemoryStream ms = new MemoryStream(byteArrayIn))
                {
                    using (Image tmp = Image.FromStream(ms))
                        img = new Bitmap(tmp);
                    ms.Close();
                }
            }
            catch
            {
                img = null;
            }

            return img;
        }
        

        #region Encrypt Password

        public static string EncryptPassword(string Message, string Passphrase)
        {
            string sReturn = string.Empty;
            UTF8Encoding UTF8 = new UTF8Encoding();
            MD5CryptoServiceProvider HashProvider = new MD5CryptoServiceProvider();
            byte[] TDESKey = HashProvider.ComputeHash(UTF8.GetBytes(Passphrase));
            TripleDESCryptoServiceProvider TDESAlgorithm = new TripleDESCryptoServiceProvider();
            TDESAlgorithm.Key = TDESKey;
            TDESAlgorithm.Mode = CipherMode.ECB;
            TDESAlgorithm.Padding = PaddingMode.PKCS7;

            byte[] DataToEncrypt = null;
            try
            {
                DataToEncrypt = UTF8.GetBytes(Message);
            }
            catch
            {
                return Message;
            }

            byte[] Results = null; 
            
            try
            {
                ICryptoTransform Encryptor = TDESAlgorithm.CreateEncryptor();
                Results = Encryptor.TransformFinalBlock(DataToEncrypt, 0, DataToEncrypt.Length);
            }
            catch
            {
                return Message;
            }
            finally
            {
                TDESAlgorithm.Clear();
                HashProvider.Clear();

                TDESAlgorithm.Dispose();
                HashProvider.Dispose();

                TDESAlgorithm = null;
                HashProvider = null;
            }
            

            sReturn = Convert.ToBase64String(Results);
            UTF8 = null;

            return sReturn;
        }

        public static string DencryptPassword(string Message, string Passphrase)
        {
            string sReturn = string.Empty;
            UTF8Encoding UTF8 = new UTF8Encoding();
            MD5CryptoServiceProvider HashProvider = new MD5CryptoServiceProvider();
            byte[] TDESKey = HashProvider.ComputeHash(UTF8.GetBytes(Passphrase));
            TripleDESCryptoServiceProvider TDESAlgorithm = new TripleDESCryptoServiceProvider();
            TDESAlgorithm.Key = TDESKey;
            TDESAlgorithm.Mode = CipherMode.ECB;
            TDESAlgorithm.Padding = PaddingMode.PKCS7;

            byte[] DataToDecrypt = null;
            try
            {
                DataToDecrypt = Convert.FromBase64String(Message);
            }
            catch
            {
                return Message;
            }

            byte[] Results = null;
            
            try
            {
                ICryptoTransform Decryptor = TDESAlgorithm.CreateDecryptor();
                Results = Decryptor.TransformFinalBlock(DataToDecrypt, 0, DataToDecrypt.Length);
            }
            catch
            {
                return Message;
            }
            finally
            {
                TDESAlgorithm.Clear();
                HashProvider.Clear();

                TDESAlgorithm.Dispose();
                HashProvider.Dispose();

                TDESAlgorithm = null;
                HashProvider = null;
            }

            sReturn = UTF8.GetString(Results);
            UTF8 = null;

            return sReturn;
        }
        #endregion

        

        

        

        private Image GetPicture (string sAvatar, string useragent)
        {
            Image img = null;

            if (string.IsNullOrEmpty(sAvatar))
                return img;
            
            byte[] buffer = GetBytesFromWeb(sAvatar, useragent);
            if (buffer == null)
                return img;

            img = ConvertBytesToImage(buffer);

            return img;
        }

        private byte[] GetBytesFromWeb(string imageURL, string useragent)
        {
            byte[] buffer = null;
            try
            {
                Uri uri = null;
                if (Uri.TryCreate(imageURL, UriKind.Absolute, out uri))
                {
                    using (WebClient wc = new WebClient())
                    {
                        wc.Headers.Add(HttpRequestHeader.UserAgent, useragent);

                        try
                        {
                            buffer = wc.DownloadData(uri);
                        }
                        catch
                        {
                            buffer = null;
                        }
                    }

                    uri = null;
                }
                else 
                {
                    buffer = System.Convert.FromBase64String(imageURL);
                }
            }
            catch
            {
                buffer = null;
            }

            return buffer;
        }

        private Image ConvertBytesToImage(byte[] imageBytes)
        {
            if (imageBytes == null)
                return null;

            try
            {
                return Image.FromStream(new MemoryStream(imageBytes));
            }
            catch (ArgumentException)
            {
                return null;
            }
        }

        private bool CheckPing(string sIp, int iMaxTimes, ref int iTimes)
        {
            if (string.IsNullOrEmpty(sIp))
                return false;

            try
            {
                using (Ping pingSender = new Ping())
                {
                    PingReply reply = pingSender.Send(sIp, 100);

                    if (reply.Status == IPStatus.Success)
                        return true;

                    iTimes++;

                    if (iTimes > iMaxTimes)
                        return false;

                    return CheckPing(sIp, iMaxTimes, ref iTimes);
                }
            }
            catch
            {
                return false;
            }
        }

        private void SetUnread()
        {
            int iUn = 0;
            if (_incoming != null)
            {
                try
                {
                    iUn = _incoming.Where(m => m.Read == false).Count();
                }
                catch
                {
                    return;
                }
            }

            UnreadCount = iUn;
        }

        private void Message_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if(PropertyChanged != null)
                PropertyChanged(sender, e);

            if (e != null &&
                string.Compare(e.PropertyName, "Read") == 0)
                SetUnread();
        }
        #endregion

        [DllImport("wininet.dll", SetLastError = true)]
        public static extern bool InternetGetConnectedState(out int lpdwFlags, int dwReserved);
    }
}

using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;

namespace SHHuaweiSms
{
    /// <summary>
    /// A source that reads the SMS received by a Huawei LTE modem through its web API at IpAddress
    /// ("host" or "host:port") every Interval seconds: it signs in, lists the inbox (Limit at a
    /// time) and raises a message for each SMS it has not raised before, deleting it from the
    /// modem when DeleteSms is set.
    /// </summary>
    [Serializable]
    public class HuaweiSms : AbstractSource
    {
        private string session;
        private HashSet<string> seen = new HashSet<string>();
        private double dLastDatetime = 0.0;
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

        public string Username { get; set; }
        public string Password { get; set; }
        public string IpAddress { get; set; }

        /// <summary>Seconds between readings.</summary>
        public int Interval { get; set; }

        /// <summary>The most SMS listed at a time.</summary>
        public int Limit { get; set; }

        /// <summary>Each SMS raised is deleted from the modem.</summary>
        public bool DeleteSms { get; set; }

        /// <summary>The sender's number shows only its last three digits.</summary>
        public bool HidePhoneNumber { get; set; }

        public HuaweiSms()
            : base()
        {
            _avatar = Properties.Resources.huawei;
            Name = PluginSingleton.GetDefaultName(GetKey());
            TcpCommand = "HUAWEISMS";
            Username = "admin";
            Password = string.Empty;
            IpAddress = string.Empty;
            Interval = 60;
            Limit = 50;
        }

        public override string GetKey()
        {
            return "HuaweiSms";
        }

        public override string ToDisplay()
        {
            string s = GetKey() + " - " + Name;
            if (!string.IsNullOrEmpty(IpAddress)) s += " - " + IpAddress;
            return s;
        }

        public override int Match(string url)
        {
            return 0;
        }

        public override void Reset()
        {
            seen = new HashSet<string>();
        }

        /// <summary>Signs in to the modem; with keep false it signs out again, which tests the settings.</summary>
        public bool Login(bool keep)
        {
            try
            {
                session = null;
                HuaweiApiObject token = Answer(Request("/api/webserver/SesTokInfo"));
                session = token.Annotations["SesInfo"];
                string secret = Base64Sha256(Username + Base64Sha256(Password) + token.Annotations["TokInfo"]);
                HuaweiApiObject answer = Post("/api/user/login", new XElement("request", new XElement("Username", Username),
                    new XElement("Password", secret), new XElement("password_type", 4)), token.Annotations["TokInfo"]);
                if (answer.IsError)
                {
                    session = null;
                    return false;
                }
                if (keep) return true;
                Post("/api/user/logout", new XElement("request", new XElement("Logout", 1)));
                session = null;
                return true;
            }
            catch (Exception)
            {
                session = null;
                return false;
            }
        }

        public override bool Start()
        {
            dLastDatetime = 0.0;
            IsRunning = true;
            LaunchStarted();
            return true;
        }

        public override bool Stop()
        {
            IsRunning = false;
            if (session != null)
                try { Post("/api/user/logout", new XElement("request", new XElement("Logout", 1))); }
                catch (Exception) { }
            session = null;
            LaunchStopped();
            return true;
        }

        /// <summary>Reads the modem once Interval seconds have passed since the last reading, or at once when forced.</summary>
        public override void Timer(bool bForceTimer)
        {
            if (bForceTimer) dLastDatetime = 0;
            if (!IsRunning) return;
            if (DateTime.UtcNow.ToOADate() - dLastDatetime < Interval / 86400.0) return;
            dLastDatetime = DateTime.UtcNow.ToOADate();

            IsDownloading = true;
            Task.Run(() => ReadSms());
        }

        private void ReadSms()
        {
            try
            {
                if (session == null && !Login(true))
                {
                    LaunchPluginStatusChanged(new Status(Name + " - login failed.", "HUAWEI SMS LOGIN FAILED", DateTime.Now, ENUM_LogType.ERROR));
                    return;
                }
                HuaweiApiObject list = Post("/api/sms/sms-list", new XElement("request", new XElement("PageIndex", 1), new XElement("ReadCount", Limit),
                    new XElement("BoxType", 1), new XElement("SortType", 0), new XElement("Ascending", 1), new XElement("UnreadPreferred", 0)));
                if (list.IsError)
                {
                    // The session has ended: sign in again on the next reading.
                    session = null;
                    LaunchPluginStatusChanged(new Status(Name + " - error " + list.Annotations["code"], "HUAWEI SMS READING FAILED", DateTime.Now, ENUM_LogType.ERROR));
                    return;
                }
                List<HuaweiApiObject> fresh = list.Items("Message").Where(m => seen.Add(m.Annotations["Index"] + "|" + m.Annotations["Date"] + "|" + m.Annotations["Phone"])).ToList();
                LaunchTotalIncomingBegin(fresh.Count);
                foreach (HuaweiApiObject sms in fresh)
                {
                    string phone = sms.Annotations["Phone"];
                    Message m = new Message();
                    m.Id = sms.Annotations["Index"];
                    m.Sender = HidePhoneNumber && phone.Length > 3 ? new string('*', phone.Length - 3) + phone.Substring(phone.Length - 3) : phone;
                    m.Body = sms.Annotations["Content"];
                    DateTime date;
                    if (DateTime.TryParseExact(sms.Annotations["Date"], "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.AssumeLocal, out date))
                        m.ReceivedDatetime = date.ToUniversalTime();
                    LaunchMessage(m);
                    if (DeleteSms) Post("/api/sms/delete-sms", new XElement("request", new XElement("Index", m.Id)));
                }
                LaunchTotalIncomingEnd(fresh.Count);
            }
            catch (Exception ex)
            {
                session = null;
                LaunchPluginStatusChanged(new Status(Name + " - " + ex.Message, "HUAWEI SMS READING FAILED", DateTime.Now, ENUM_LogType.ERROR));
            }
            finally
            {
                IsDownloading = false;
            }
        }

        /// <summary>The hexadecimal SHA-256 of the text, in base64: how the modem's web page hides a password.</summary>
        private static string Base64Sha256(string text)
        {
            using (SHA256 sha = SHA256.Create())
            {
                string hex = string.Concat(sha.ComputeHash(Encoding.UTF8.GetBytes(text)).Select(b => b.ToString("x2")));
                return Convert.ToBase64String(Encoding.UTF8.GetBytes(hex));
            }
        }

        /// <summary>A request to the modem, with the session's cookie once there is one.</summary>
        private HttpWebRequest Request(string path)
        {
            HttpWebRequest request = (HttpWebRequest)WebRequest.Create("http://" + IpAddress.Trim() + path);
            request.Timeout = 10000;
            if (session != null) request.Headers[HttpRequestHeader.Cookie] = session;
            return request;
        }

        private HuaweiApiObject Answer(HttpWebRequest request)
        {
            using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
            {
                string cookie = response.Headers[HttpResponseHeader.SetCookie];
                if (!string.IsNullOrEmpty(cookie)) session = cookie.Split(';')[0];
                using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
                    return new HuaweiApiObject(XElement.Parse(reader.ReadToEnd()));
            }
        }

        /// <summary>Posts the request with the verification token given, else a fresh one.</summary>
        private HuaweiApiObject Post(string path, XElement body, string token = null)
        {
            if (token == null) token = Answer(Request("/api/webserver/SesTokInfo")).Annotations["TokInfo"];
            HttpWebRequest request = Request(path);
            request.Method = "POST";
            request.ContentType = "application/x-www-form-urlencoded; charset=UTF-8";
            request.Headers["__RequestVerificationToken"] = token;
            byte[] data = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"UTF-8\"?>" + body);
            using (Stream stream = request.GetRequestStream()) stream.Write(data, 0, data.Length);
            return Answer(request);
        }
    }

    /// <summary>An answer of the modem's web API: the texts of an element's children by name.</summary>
    internal class HuaweiApiObject : IHuaweiApiObject
    {
        private readonly XElement element;

        public HuaweiApiObject(XElement element)
        {
            this.element = element;
            Annotations = element.Elements().GroupBy(e => e.Name.LocalName).ToDictionary(g => g.Key, g => g.First().Value);
        }

        public Dictionary<string, string> Annotations { get; set; }

        /// <summary>The modem answered &lt;error&gt; (its code is Annotations["code"]).</summary>
        public bool IsError
        {
            get { return element.Name.LocalName == "error"; }
        }

        /// <summary>The elements of the given name anywhere in the answer.</summary>
        public IEnumerable<HuaweiApiObject> Items(string name)
        {
            return element.Descendants(name).Select(e => new HuaweiApiObject(e));
        }
    }
}

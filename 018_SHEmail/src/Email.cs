using System;
using System.Collections.Generic;
using System.Drawing;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;
using EmailWrapper;

namespace SHEmail
{
    /// <summary>
    /// A source that reads an IMAP mailbox every Interval seconds and raises the e-mails of the
    /// last LastDays days it has not raised before: a message with the sender, subject and body,
    /// and one more, with the subject, for each attachment of a known kind, which it carries.
    /// </summary>
    [Serializable]
    public class Email : AbstractSource
    {
        private Wrapper wrapper;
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

        public string Host { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        public int Port { get; set; }
        public bool SSL { get; set; }

        /// <summary>Seconds between readings.</summary>
        public int Interval { get; set; }

        /// <summary>The most recent e-mails read at a time.</summary>
        public int Limit { get; set; }

        /// <summary>How many days back e-mails are read.</summary>
        public int LastDays { get; set; }

        public Email()
            : base()
        {
            _avatar = Properties.Resources.email;
            Name = PluginSingleton.GetDefaultName(GetKey());
            TcpCommand = "EMAIL";
            Host = string.Empty;
            Username = string.Empty;
            Password = string.Empty;
            Port = 993;
            SSL = true;
            Interval = 60;
            Limit = 50;
            LastDays = 1;
        }

        public override string GetKey()
        {
            return "Email";
        }

        public override string ToDisplay()
        {
            string s = GetKey() + " - " + Name;
            if (!string.IsNullOrEmpty(Username)) s += " - " + Username;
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

        /// <summary>Signs in to the mailbox; with keep false it signs out again, which tests the settings.</summary>
        public bool Login(bool keep)
        {
            Wrapper w = new Wrapper();
            bool ok = w.Initialize(Host, Username, Password, Port, SSL);
            if (!keep || !ok)
            {
                w.Dispose();
                return ok;
            }
            w.OnErrorMessage += ReadFailed;
            wrapper = w;
            return ok;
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
            if (wrapper != null) wrapper.Dispose();
            wrapper = null;
            LaunchStopped();
            return true;
        }

        /// <summary>Reads the mailbox once Interval seconds have passed since the last reading, or at once when forced; signs in first when needed.</summary>
        public override void Timer(bool bForceTimer)
        {
            if (bForceTimer) dLastDatetime = 0;
            if (!IsRunning) return;
            if (DateTime.UtcNow.ToOADate() - dLastDatetime < Interval / 86400.0) return;
            dLastDatetime = DateTime.UtcNow.ToOADate();

            if (wrapper == null && !Login(true))
            {
                LaunchPluginStatusChanged(new Status(Name + " - login failed.", "EMAIL LOGIN FAILED", DateTime.Now, ENUM_LogType.ERROR));
                return;
            }
            IsDownloading = true;
            if (!wrapper.GetEmailsAsync(EmailType.Imap, Limit, DateTime.Now.AddDays(1), DateTime.Now.AddDays(-LastDays), MailArrived)) IsDownloading = false;
        }

        private void ReadFailed(string sMessage)
        {
            LaunchPluginStatusChanged(new Status(Name + " - " + sMessage, "EMAIL READING FAILED", DateTime.Now, ENUM_LogType.ERROR));
            IsDownloading = false;
        }

        private void MailArrived(List<EmailWrapper.Message> mess, Exception ex)
        {
            List<EmailWrapper.Message> fresh = mess.FindAll(m => !seen.Contains(m.Guid));
            fresh.ForEach(m => seen.Add(m.Guid));
            LaunchTotalIncomingBegin(fresh.Count);
            foreach (EmailWrapper.Message mail in fresh)
            {
                SocialHubLibrary.Message m = new SocialHubLibrary.Message();
                // An attachment's message goes by the attachment's own id, the e-mail's by its uid.
                m.Id = mail.Media == null ? mail.Guid : mail.Media.Guid;
                m.Sender = mail.From;
                m.Body = mail.Body;
                m.ReceivedDatetime = mail.Datetime;
                m.Attachment = GetAttachment(mail.Media);
                LaunchMessage(m);
            }
            LaunchTotalIncomingEnd(fresh.Count);
            IsDownloading = false;
        }

        /// <summary>The hub's kind of the attachment, holding its content; null for none.</summary>
        private static IMultiMedia GetAttachment(Media media)
        {
            if (media is EmailWrapper.Picture) return new Photo { Guid = media.Guid, Source = media.Source, Extension = media.Extension, Data = media.Data };
            if (media is EmailWrapper.Audio) return new Audio { Guid = media.Guid, Source = media.Source, Extension = media.Extension, Data = media.Data };
            if (media is EmailWrapper.Video) return new Video { Guid = media.Guid, Source = media.Source, Extension = media.Extension, Data = media.Data };
            return null;
        }
    }
}

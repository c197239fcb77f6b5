using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;
using TwitterWrapper;

namespace SHTwitter
{
    /// <summary>
    /// A source that searches X (Twitter) for the posts with its hashtag or mention every Interval
    /// seconds, those of the last days at first and then those after the last one found, and
    /// raises a message for each post it has not raised before: the sender named as SenderName
    /// says, the text (without the hashtag, or the hashtag and the mention, when asked), the
    /// post's photo as the message's picture, else the sender's.
    /// </summary>
    [Serializable]
    public class X : AbstractSource
    {
        private Wrapper wrapper;
        private HashSet<decimal> seen = new HashSet<decimal>();
        private decimal lastId = 0;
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

        public string Email { get; set; }
        public string Password { get; set; }

        /// <summary>The token of the last sign-in, kept so that the next one needs no password.</summary>
        public string AccessToken { get; set; }

        /// <summary>Seconds between searches.</summary>
        public int Interval { get; set; }

        /// <summary>How many days back the first search looks.</summary>
        public int LastDays { get; set; }

        /// <summary>The most posts a search returns.</summary>
        public int MaximunPost { get; set; }

        /// <summary>The hashtag searched, with its '#'; a lone '#' searches none.</summary>
        public string HashTag { get; set; }

        /// <summary>The mention searched, with its '@'; a lone '@' searches none.</summary>
        public string Mention { get; set; }

        public EnumTwitterUser SenderName { get; set; }

        /// <summary>The hashtag is taken out of the message.</summary>
        public bool DeleteHashTag { get; set; }

        /// <summary>The hashtag and the mention are taken out of the message.</summary>
        public bool DeleteTag { get; set; }

        public X()
            : base()
        {
            _avatar = Properties.Resources.X;
            Name = PluginSingleton.GetDefaultName(GetKey());
            TcpCommand = "X";
            Email = string.Empty;
            Password = string.Empty;
            AccessToken = string.Empty;
            Interval = 60;
            LastDays = 1;
            MaximunPost = 20;
            HashTag = "#";
            Mention = "@";
        }

        public override string GetKey()
        {
            return "X";
        }

        public override string ToDisplay()
        {
            return GetKey() + " - " + Name + " - " + string.Join(" ", Queries());
        }

        public override int Match(string url)
        {
            return 0;
        }

        public override void Reset()
        {
            seen = new HashSet<decimal>();
            lastId = 0;
        }

        private List<string> Queries()
        {
            return new[] { HashTag, Mention }.Where(q => q != null && q.Trim().Length > 1).Select(q => q.Trim()).ToList();
        }

        /// <summary>Signs in (with the kept token, else the e-mail and password); with keep false it lets the session go again.</summary>
        public bool Login(bool keep)
        {
            Wrapper w = new Wrapper();
            if (!w.Initialize(Email, Password, AccessToken))
            {
                w.Dispose();
                return false;
            }
            AccessToken = w.AccessToken;
            if (!keep)
            {
                w.Dispose();
                return true;
            }
            w.OnErrorMessage += Wrapper_OnErrorMessage;
            wrapper = w;
            return true;
        }

        /// <summary>After a refused sign-in, the token is forgotten and the next search signs in again.</summary>
        private void Wrapper_OnErrorMessage(string sMessage)
        {
            IsDownloading = false;
            if (wrapper != null && !wrapper.IsInitialized)
            {
                AccessToken = string.Empty;
                wrapper = null;
            }
            LaunchPluginStatusChanged(new Status(Name + " - " + sMessage, "X ERROR", DateTime.Now, ENUM_LogType.ERROR));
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

        /// <summary>Searches once Interval seconds have passed since the last search, or at once when forced.</summary>
        public override void Timer(bool bForceTimer)
        {
            if (bForceTimer) dLastDatetime = 0;
            if (!IsRunning) return;
            if (DateTime.UtcNow.ToOADate() - dLastDatetime < Interval / 86400.0) return;
            if (wrapper == null && !Login(true))
            {
                dLastDatetime = DateTime.UtcNow.ToOADate();
                LaunchPluginStatusChanged(new Status(Name + " - login failed.", "X LOGIN FAILED", DateTime.Now, ENUM_LogType.ERROR));
                return;
            }
            wrapper.DisplayName = SenderName;
            IsDownloading = true;
            // Refused until the sign-in has been checked: the next tick tries again.
            if (!wrapper.GetTweetsAsync(lastId, DateTime.Now.AddDays(-LastDays), DateTime.Now, MaximunPost, Queries(), TweetsArrived))
                IsDownloading = false;
            else
                dLastDatetime = DateTime.UtcNow.ToOADate();
        }

        private void TweetsArrived(List<Tweet> tweets, Exception ex)
        {
            List<Tweet> fresh = tweets.Where(t => seen.Add(t.Id)).OrderBy(t => t.Id).ToList();
            LaunchTotalIncomingBegin(fresh.Count);
            foreach (Tweet tweet in fresh)
            {
                string body = tweet.Message;
                if (DeleteHashTag || DeleteTag) body = Without(body, HashTag);
                if (DeleteTag) body = Without(body, Mention);
                TwitterWrapper.Photo photo = tweet.Media as TwitterWrapper.Photo;
                Message m = new Message();
                m.Id = tweet.Id.ToString();
                m.Sender = tweet.Name;
                m.Body = body;
                m.Picture = photo != null && photo.Image != null ? photo.Image : tweet.Picture;
                m.ReceivedDatetime = tweet.Datetime.ToUniversalTime();
                if (tweet.Id > lastId) lastId = tweet.Id;
                LaunchMessage(m);
            }
            LaunchTotalIncomingEnd(fresh.Count);
            IsDownloading = false;
        }

        /// <summary>The text without the tag (in any case), its spaces closed up.</summary>
        private static string Without(string text, string tag)
        {
            if (tag == null || tag.Trim().Length <= 1) return text;
            string without = Regex.Replace(text, Regex.Escape(tag.Trim()) + "\\b", string.Empty, RegexOptions.IgnoreCase);
            return Regex.Replace(without, "\\s{2,}", " ").Trim();
        }
    }
}

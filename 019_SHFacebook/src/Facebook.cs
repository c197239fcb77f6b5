using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;
using FacebookWrapper;

namespace SHFacebook
{
    /// <summary>
    /// A source that reads the user's wall, news feed or fan page on Facebook every Interval
    /// seconds, the posts of the last days at first and then those since the last one found, and
    /// raises a message for each post it has not raised before: the poster as sender, the text as
    /// body, the attached photo as the message's picture, else the poster's.
    /// </summary>
    [Serializable]
    public class Facebook : AbstractSource
    {
        private Wrapper wrapper;
        private HashSet<string> seen = new HashSet<string>();
        private DateTime lastPost = DateTime.MinValue;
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

        /// <summary>Seconds between readings.</summary>
        public int Interval { get; set; }

        /// <summary>How many days back the first reading looks.</summary>
        public int LastDays { get; set; }

        /// <summary>The most posts a reading returns.</summary>
        public int MaximunPost { get; set; }

        /// <summary>The news feed is read instead of the wall.</summary>
        public bool SearchForNewsFeeds { get; set; }

        /// <summary>The fan page named FanPageName is read instead of the wall.</summary>
        public bool FanPageMode { get; set; }

        public string FanPageName { get; set; }

        public Facebook()
            : base()
        {
            _avatar = Properties.Resources.facebook;
            Name = PluginSingleton.GetDefaultName(GetKey());
            TcpCommand = "FACEBOOK";
            Email = string.Empty;
            Password = string.Empty;
            AccessToken = string.Empty;
            Interval = 60;
            LastDays = 1;
            MaximunPost = 20;
            FanPageName = string.Empty;
        }

        public override string GetKey()
        {
            return "Facebook";
        }

        public override string ToDisplay()
        {
            return GetKey() + " - " + Name + (FanPageMode ? " - " + FanPageName : string.Empty);
        }

        public override int Match(string url)
        {
            return 0;
        }

        public override void Reset()
        {
            seen = new HashSet<string>();
            lastPost = DateTime.MinValue;
        }

        /// <summary>Signs in (with the kept token, else the e-mail and password); with keep false it signs out again.</summary>
        public bool Login(bool keep)
        {
            Wrapper w = new Wrapper();
            if (!w.Initialize(Guid.ToString(), Email, Password, AccessToken, SearchForNewsFeeds, FanPageMode))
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

        /// <summary>After a refused token, it is forgotten and the next reading signs in again.</summary>
        private void Wrapper_OnErrorMessage(string sMessage)
        {
            IsDownloading = false;
            if (wrapper != null && !wrapper.IsInitialized)
            {
                AccessToken = string.Empty;
                wrapper = null;
            }
            LaunchPluginStatusChanged(new Status(Name + " - " + sMessage, "FACEBOOK ERROR", DateTime.Now, ENUM_LogType.ERROR));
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

        /// <summary>Reads once Interval seconds have passed since the last reading, or at once when forced.</summary>
        public override void Timer(bool bForceTimer)
        {
            if (bForceTimer) dLastDatetime = 0;
            if (!IsRunning) return;
            if (DateTime.UtcNow.ToOADate() - dLastDatetime < Interval / 86400.0) return;
            dLastDatetime = DateTime.UtcNow.ToOADate();
            if (wrapper == null && !Login(true))
            {
                LaunchPluginStatusChanged(new Status(Name + " - login failed.", "FACEBOOK LOGIN FAILED", DateTime.Now, ENUM_LogType.ERROR));
                return;
            }
            DateTime from = lastPost == DateTime.MinValue ? DateTime.Now.AddDays(-LastDays) : lastPost;
            IsDownloading = true;
            bool asked;
            try
            {
                if (FanPageMode)
                    asked = wrapper.GetFanPagePostsAsync(FanPageName, from, DateTime.Now, MaximunPost, PostsArrived);
                else if (SearchForNewsFeeds)
                    asked = wrapper.GetNewsFeedsAsync(from, DateTime.Now, MaximunPost, PostsArrived);
                else
                    asked = wrapper.GetWallPostsAsync(from, DateTime.Now, MaximunPost, PostsArrived);
            }
            catch (Exception ex)
            {
                // The page list is asked at once: a refused token shows here.
                asked = false;
                wrapper = null;
                AccessToken = string.Empty;
                LaunchPluginStatusChanged(new Status(Name + " - " + ex.Message, "FACEBOOK ERROR", DateTime.Now, ENUM_LogType.ERROR));
            }
            if (!asked) IsDownloading = false;
        }

        private void PostsArrived(List<WallPost> posts, Exception ex)
        {
            List<WallPost> fresh = posts.Where(p => seen.Add(p.Id)).OrderBy(p => p.Datetime).ToList();
            LaunchTotalIncomingBegin(fresh.Count);
            foreach (WallPost post in fresh)
            {
                FacebookWrapper.ObjectModel.Photo photo = post.Media as FacebookWrapper.ObjectModel.Photo;
                Message m = new Message();
                m.Id = post.Id;
                m.Sender = post.Name;
                m.Body = post.Message;
                m.Picture = photo != null && photo.Image != null ? photo.Image : post.Picture;
                m.ReceivedDatetime = post.Datetime.ToUniversalTime();
                if (post.Datetime > lastPost) lastPost = post.Datetime;
                LaunchMessage(m);
            }
            LaunchTotalIncomingEnd(fresh.Count);
            IsDownloading = false;
        }
    }
}

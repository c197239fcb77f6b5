using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;
using FlickrWrapper;
using Photo = FlickrWrapper.Photo;

namespace SHFlickr
{
    /// <summary>
    /// A source that searches Flickr for the photos with its tags every Interval seconds, those
    /// taken in the last days at first and then since the last one found, and raises a message for
    /// each photo it has not raised before: the owner as sender, the title as body, the photo as
    /// the message's picture.
    /// </summary>
    [Serializable]
    public class Flickr : AbstractSource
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

        /// <summary>Seconds between searches.</summary>
        public int Interval { get; set; }

        /// <summary>How many days back the first search looks.</summary>
        public int LastDays { get; set; }

        /// <summary>The most photos a search returns.</summary>
        public int MaximunPost { get; set; }

        /// <summary>The tag searched, written with a leading '#'.</summary>
        public string Tags { get; set; }

        public Flickr()
            : base()
        {
            _avatar = Properties.Resources.flickr;
            Name = PluginSingleton.GetDefaultName(GetKey());
            TcpCommand = "FLICKR";
            Email = string.Empty;
            Password = string.Empty;
            AccessToken = string.Empty;
            Interval = 60;
            LastDays = 1;
            MaximunPost = 20;
            Tags = "#";
        }

        public override string GetKey()
        {
            return "Flickr";
        }

        public override string ToDisplay()
        {
            return GetKey() + " - " + Name + " - " + Tags;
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

        /// <summary>A refused token is forgotten, and the next search signs in again.</summary>
        private void Wrapper_OnErrorMessage(string sMessage)
        {
            IsDownloading = false;
            if (wrapper != null && !wrapper.IsInitialized)
            {
                AccessToken = string.Empty;
                wrapper = null;
            }
            LaunchPluginStatusChanged(new Status(Name + " - " + sMessage, "FLICKR ERROR", DateTime.Now, ENUM_LogType.ERROR));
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
                LaunchPluginStatusChanged(new Status(Name + " - login failed.", "FLICKR LOGIN FAILED", DateTime.Now, ENUM_LogType.ERROR));
                return;
            }
            DateTime from = lastPost == DateTime.MinValue ? DateTime.Now.AddDays(-LastDays) : lastPost;
            IsDownloading = true;
            // Refused until the sign-in has been checked: the next tick tries again.
            if (!wrapper.GetPhotosAsync(from, DateTime.Now, MaximunPost, Tags.Replace("#", string.Empty), PhotosArrived))
                IsDownloading = false;
            else
                dLastDatetime = DateTime.UtcNow.ToOADate();
        }

        private void PhotosArrived(List<Photo> photos, Exception ex)
        {
            List<Photo> fresh = photos.Where(p => seen.Add(p.Id)).OrderBy(p => p.Datetime).ToList();
            LaunchTotalIncomingBegin(fresh.Count);
            foreach (Photo photo in fresh)
            {
                Message m = new Message();
                m.Id = photo.Id;
                m.Sender = photo.UserId;
                m.Body = photo.Title;
                m.Picture = ImageHelper.GetImage(new Uri(photo.URL));
                m.ReceivedDatetime = photo.Datetime.ToUniversalTime();
                if (photo.Datetime > lastPost) lastPost = photo.Datetime;
                LaunchMessage(m);
            }
            LaunchTotalIncomingEnd(fresh.Count);
            IsDownloading = false;
        }
    }
}

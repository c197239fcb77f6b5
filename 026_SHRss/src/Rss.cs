using System;
using System.Collections.Generic;
using System.Drawing;
using SocialHubLibrary;
using RssReaderWrapper;

namespace SHRss
{
    /// <summary>
    /// A source that reads an RSS or RDF feed every Interval seconds and raises a message for each
    /// entry it has not raised before: the title as sender, the description as body, the entry's
    /// picture as the message's.
    /// </summary>
    [Serializable]
    public class Rss : AbstractSource
    {
        private Wrapper wrapper;
        private HashSet<string> seen = new HashSet<string>();
        private double dLastDatetime = 0.0;
        private Color _color = Color.Transparent;
        private Image _avatar = null;
        private string _url = string.Empty;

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

        /// <summary>The feed's address; another address forgets the entries already raised.</summary>
        public string Url
        {
            get { return _url; }
            set
            {
                if (string.Compare(value, _url, true) == 0) return;
                _url = value;
                Reset();
            }
        }

        public int FeedLimit { get; set; }

        public int ItemsLimit { get; set; }

        /// <summary>Seconds between readings.</summary>
        public int Interval { get; set; }

        /// <summary>The feed is RDF (RSS 1.0).</summary>
        public bool RDFMode { get; set; }

        public Rss()
            : base()
        {
            _avatar = Properties.Resources.rss;
            Name = PluginSingleton.GetDefaultName(GetKey());
            TcpCommand = "RSS";
            FeedLimit = 100;
            ItemsLimit = 100;
            Interval = 60;
        }

        public override string GetKey()
        {
            return "Rss";
        }

        public override string ToDisplay()
        {
            string s = GetKey() + " - " + Name;
            if (!string.IsNullOrEmpty(_url)) s += " - " + _url;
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

        public override bool Start()
        {
            wrapper = new Wrapper();
            wrapper.Initialize(_url, FeedLimit, ItemsLimit);
            dLastDatetime = 0.0;
            IsRunning = true;
            LaunchStarted();
            return true;
        }

        public override bool Stop()
        {
            IsRunning = false;
            LaunchStopped();
            return true;
        }

        /// <summary>Reads the feed once Interval seconds have passed since the last reading, or at once when forced.</summary>
        public override void Timer(bool bForceTimer)
        {
            if (bForceTimer) dLastDatetime = 0;
            if (!IsRunning || wrapper == null) return;
            if (DateTime.UtcNow.ToOADate() - dLastDatetime < Interval / 86400.0) return;
            dLastDatetime = DateTime.UtcNow.ToOADate();

            IsDownloading = true;
            if (!wrapper.GetRssAsync(DateTime.MinValue, RDFMode, RssArrived)) IsDownloading = false;
        }

        private void RssArrived(List<RssItem> items)
        {
            List<RssItem> fresh = items.FindAll(i => seen.Add(i.Title + "\n" + i.Description));
            LaunchTotalIncomingBegin(fresh.Count);
            foreach (RssItem item in fresh)
            {
                Message m = new Message();
                m.Sender = item.Title;
                m.Body = item.Description;
                m.Picture = item.Image;
                if (item.Datetime != DateTime.MinValue) m.ReceivedDatetime = item.Datetime.ToUniversalTime();
                LaunchMessage(m);
            }
            LaunchTotalIncomingEnd(fresh.Count);
            IsDownloading = false;
        }
    }
}

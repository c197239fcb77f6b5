using System;
using System.Collections.Generic;
using System.Drawing;
using SocialHubLibrary;
using OpenWeatherMapWrapper;

namespace SHOpenWeatherMap
{
    /// <summary>
    /// A source that asks the weather service every Interval seconds for the current weather (or
    /// the forecast) of its cities and raises a message per city: the city as sender, the answer
    /// in MessageFormat as body, the weather's icon as the message's picture.
    /// </summary>
    [Serializable]
    public class OpenWeatherMap : AbstractSource
    {
        private Wrapper wrapper;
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

        /// <summary>The message text; the placeholders of Wrapper.GetFields are filled from the answer.</summary>
        public string MessageFormat { get; set; }

        /// <summary>The service's ids of the cities asked, in order.</summary>
        public List<int> Cities { get; set; }

        public MetricDegrees Metric { get; set; }

        public Language Language { get; set; }

        /// <summary>Seconds between requests.</summary>
        public int Interval { get; set; }

        /// <summary>The country last picked in the panel.</summary>
        public string LastCountry { get; set; }

        /// <summary>Asks the forecast instead of the current weather.</summary>
        public bool ForecastSearch { get; set; }

        public OpenWeatherMap()
            : base()
        {
            _avatar = Properties.Resources.OpenWeatherMap;
            Name = PluginSingleton.GetDefaultName(GetKey());
            TcpCommand = "OPENWEATHERMAP";
            MessageFormat = Wrapper.DefaultFields;
            Cities = new List<int>();
            Metric = MetricDegrees.Metric;
            Language = Language.EN;
            Interval = 600;
            LastCountry = string.Empty;
        }

        public override string GetKey()
        {
            return "OpenWeatherMap";
        }

        public override string ToDisplay()
        {
            return GetKey() + " - " + Name;
        }

        public override int Match(string url)
        {
            return 0;
        }

        public override void Reset()
        {
            dLastDatetime = 0.0;
        }

        public override bool Start()
        {
            wrapper = new Wrapper();
            wrapper.Initialize(ForecastSearch, MessageFormat);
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

        /// <summary>Asks the service once Interval seconds have passed since the last request, or at once when forced.</summary>
        public override void Timer(bool bForceTimer)
        {
            if (bForceTimer) dLastDatetime = 0;
            if (!IsRunning || wrapper == null) return;
            if (DateTime.UtcNow.ToOADate() - dLastDatetime < Interval / 86400.0) return;
            dLastDatetime = DateTime.UtcNow.ToOADate();

            IsDownloading = true;
            if (!wrapper.GetAsync(DateTime.UtcNow, Cities, Metric, Language, WeatherArrived)) IsDownloading = false;
        }

        private void WeatherArrived(List<Item> items)
        {
            LaunchTotalIncomingBegin(items.Count);
            foreach (Item item in items)
            {
                Message m = new Message();
                m.Id = item.Id;
                m.Sender = item.City;
                m.Body = item.Message;
                m.Picture = item.Image;
                m.ReceivedDatetime = item.Datetime;
                LaunchMessage(m);
            }
            LaunchTotalIncomingEnd(items.Count);
            IsDownloading = false;
        }
    }
}

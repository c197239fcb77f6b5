// Stands in for the OpenWeatherMap client library that OpenWeatherMapWrapper is written for, which
// no registry serves: the members the wrapper calls, asking the service's JSON API over HTTP
// (Newtonsoft.Json reads the answers). The library takes and gives the wrapper's own MetricDegrees
// and Language, so it is compiled into the wrapper's assembly (OpenWeatherMapWrapper.csproj).
// The service's address is a setting: appSettings "OpenWeatherMap.BaseAddress", else the online one.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;
using OpenWeatherMapWrapper;

namespace OpenWeatherMap
{
    public class OpenWeatherMapClient
    {
        /// <summary>The API's address, ending in '/'.</summary>
        public static string BaseAddress = ConfigurationManager.AppSettings["OpenWeatherMap.BaseAddress"] ?? "http://api.openweathermap.org/data/2.5/";

        public OpenWeatherMapClient(string apiKey)
        {
            CurrentWeather = new CurrentWeatherClient(apiKey);
            Forecast = new ForecastClient(apiKey);
        }

        public CurrentWeatherClient CurrentWeather { get; private set; }

        public ForecastClient Forecast { get; private set; }

        /// <summary>The JSON answer to path with the key, units and language in its query.</summary>
        internal static JObject Get(string apiKey, string path, MetricDegrees metric, Language language)
        {
            string units = metric == MetricDegrees.Metric ? "&units=metric" : metric == MetricDegrees.Imperial ? "&units=imperial" : "";
            using (WebClient client = new WebClient { Encoding = System.Text.Encoding.UTF8 })
                return JObject.Parse(client.DownloadString(BaseAddress + path + units + "&lang=" + language.ToString().ToLowerInvariant() + "&appid=" + Uri.EscapeDataString(apiKey)));
        }

        /// <summary>Runs the request on a worker thread and hands its answer, or null when it fails, to callback.</summary>
        internal static IAsyncResult Run<T>(Func<List<T>> request, Action<List<T>, object> callback, object state)
        {
            return Task.Run(() =>
            {
                List<T> answer;
                try { answer = request(); }
                catch (Exception) { answer = null; }
                callback(answer, state);
            });
        }
    }

    public class CurrentWeatherClient
    {
        private readonly string apiKey;

        internal CurrentWeatherClient(string apiKey) { this.apiKey = apiKey; }

        /// <summary>The current weather of several cities in one request.</summary>
        public IAsyncResult GetByCitiesId(Action<List<CurrentWeatherResponse>, object> callback, object state, List<int> cities, MetricDegrees metric, Language language)
        {
            return OpenWeatherMapClient.Run(() => OpenWeatherMapClient.Get(apiKey, "group?id=" + string.Join(",", cities), metric, language)["list"]
                .Select(city => new CurrentWeatherResponse(city, metric)).ToList(), callback, state);
        }
    }

    public class ForecastClient
    {
        private readonly string apiKey;

        internal ForecastClient(string apiKey) { this.apiKey = apiKey; }

        /// <summary>The forecast of each city (daily, or every three hours), count periods when given.</summary>
        public IAsyncResult GetByCitiesId(Action<List<ForecastResponse>, object> callback, object state, List<int> cities, bool daily, MetricDegrees metric, Language language, int? count)
        {
            return OpenWeatherMapClient.Run(() => cities.Select(id => new ForecastResponse(OpenWeatherMapClient.Get(apiKey,
                (daily ? "forecast/daily" : "forecast") + "?id=" + id + (count.HasValue ? "&cnt=" + count : ""), metric, language))).ToList(), callback, state);
        }
    }

    public class CurrentWeatherResponse
    {
        internal CurrentWeatherResponse(JToken json, MetricDegrees metric)
        {
            City = new City { Id = (int)json["id"], Name = (string)json["name"] };
            LastUpdate = new LastUpdate { Value = DateTimeOffset.FromUnixTimeSeconds((long)json["dt"]).UtcDateTime };
            JToken weather = json["weather"].First;
            Weather = new Weather { Value = (string)weather["description"], Image = Icon((string)weather["icon"]) };
            JToken main = json["main"];
            Temperature = new Temperature { SystemUnit = metric, Value = (double)main["temp"], Min = (double)main["temp_min"], Max = (double)main["temp_max"] };
            Humidity = new Measure { Value = (double)main["humidity"], Unit = "%" };
            Pressure = new Measure { Value = (double)main["pressure"], Unit = "hPa" };
        }

        public City City { get; private set; }
        public LastUpdate LastUpdate { get; private set; }
        public Weather Weather { get; private set; }
        public Temperature Temperature { get; private set; }
        public Measure Humidity { get; private set; }
        public Measure Pressure { get; private set; }

        /// <summary>The weather's icon from the service's host; null when it can't be had.</summary>
        private static Image Icon(string code)
        {
            try
            {
                using (WebClient client = new WebClient())
                using (MemoryStream data = new MemoryStream(client.DownloadData(new Uri(new Uri(OpenWeatherMapClient.BaseAddress), "/img/w/" + code + ".png"))))
                    return new Bitmap(Image.FromStream(data));
            }
            catch (Exception)
            {
                return null;
            }
        }
    }

    public class ForecastResponse
    {
        internal ForecastResponse(JObject json)
        {
            Location = new City { Id = (int)json["city"]["id"], Name = (string)json["city"]["name"] };
        }

        public City Location { get; private set; }
    }

    public class City
    {
        public int Id { get; set; }
        public string Name { get; set; }
    }

    public class LastUpdate
    {
        public DateTime Value { get; set; }
    }

    public class Weather
    {
        public string Value { get; set; }
        public Image Image { get; set; }
    }

    public class Temperature
    {
        public MetricDegrees SystemUnit { get; set; }
        public double Value { get; set; }
        public double Min { get; set; }
        public double Max { get; set; }
    }

    public class Measure
    {
        public double Value { get; set; }
        public string Unit { get; set; }
    }
}

/*
 * Wraps an OpenWeatherMapClient so callers can request current weather or forecasts for a list of
 * city ids and get back a flat list of Item records. A caller runs Initialize to create the client
 * and choose the mode and message template, then calls GetAsync with a delegate. That delegate
 * travels as the async state object to a private callback. The callback converts the responses
 * into Item objects, filling each Message by replacing {placeholders} in the template with
 * response values, and then invokes the delegate. Dispose drops the client, after which GetAsync
 * refuses new requests.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using TelneRel;

using OpenWeatherMap;

namespace OpenWeatherMapWrapper
{
    /// <summary>
    /// Languages passed through GetAsync to the client, each tagged with a Description holding its
    /// display name.
    /// </summary>
    public enum Language
    {
        [System.ComponentModel.Description("English")]	EN,			// English
        [System.ComponentModel.Description("Pусский")]	RU,			// Russian
        [System.ComponentModel.Description("Italiano")]	IT,			// Italian
        [System.ComponentModel.Description("Español")]	SP,			// Espanol
        [System.ComponentModel.Description("Український")]UA,		// Ukrainian
        [System.ComponentModel.Description("Deutsch")]	DE,			// Deutsch
        [System.ComponentModel.Description("Português")]PT,			// Portuguese
        [System.ComponentModel.Description("Român")]	RO,			// Romanian
        [System.ComponentModel.Description("Polskie")]	PL,			// Polish
        [System.ComponentModel.Description("Suomi")]	FI,			// Finnish
        [System.ComponentModel.Description("Nederlandse")]NL,			// Dutch
        [System.ComponentModel.Description("Français")]	FR,			// French
        [System.ComponentModel.Description("български")]BG,			// Bulgarian
        [System.ComponentModel.Description("Svenska")]	SE,			// Swedish
        [System.ComponentModel.Description("中國")]		ZH_TW,		// Chinese Traditional
        [System.ComponentModel.Description("中国")]		ZH_CN,		// Chinese Simplified
        [System.ComponentModel.Description("Türk")]		TR,			// Turkish
    }    
    
    /// <summary>
    /// Temperature systems, each tagged with a Description holding the unit suffix that
    /// ParseWeatherMessage appends to formatted temperatures.
    /// </summary>
    public enum MetricDegrees
    {
        [System.ComponentModel.Description("°K")]	Internal,
        [System.ComponentModel.Description("°C")]	Metric,
        [System.ComponentModel.Description("°F")]	Imperial,
    }
    
    /// <summary>
    /// One result row handed to WeatherCallback, built from either a current-weather or a forecast
    /// response.
    /// </summary>
    public class Item
    {
        public string		Id { get; set; }
        public string		City { get; set; }
        public string		Message { get; set; }
        public Image		Image { get; set; }
        public DateTime		Datetime { get; set; }

		public Item()
		{
		}
    }
    
    public class Wrapper : IDisposable
    {
        /// <summary>
        /// Receives the converted results; it is called with an empty list when a response is null,
        /// empty or fails to convert.
        /// </summary>
        public delegate void WeatherCallback(List<Item> items);
        
        /// <summary>
        /// Public and mutable, so changing it also changes the first entry GetFields returns and
        /// the template of Wrapper instances created afterwards.
        /// </summary>
        public static string DefaultFields = "{temperature}";
        private const string api = "YOUR_OPENWEATHERMAP_API_KEY";

        private bool _isInitialized = false;
        public bool IsInitialized
        {
            get { return _isInitialized; }
        }

        private OpenWeatherMap.OpenWeatherMapClient client;

        private bool _forecast;
        public bool Forecast
        {
            get { return _forecast; }
            set { _forecast = value; }
        }

        private string _message = DefaultFields;
        public string MessageFormat
        {
            get { return _message; }
            set { _message = value; }
        }

        public Wrapper()
        {
            _forecast = false;
            _message = DefaultFields;
        }

        /// <summary>
        /// Builds a new client on every call, so calling it again replaces any earlier client and
        /// resets the mode and template; the flag is cleared first and set only after the client
        /// exists.
        /// </summary>
        public bool Initialize(bool bForecast, string sMessage)
        {
            _isInitialized = false;

            _forecast = bForecast;
            _message = sMessage;

            client = new OpenWeatherMap.OpenWeatherMapClient(api);

            _isInitialized = true;
            return _isInitialized;
        }

        /// <summary>
        /// Only the client is released; IsInitialized stays true, but GetAsync still returns false
        /// afterwards because it checks for a null client.
        /// </summary>
        public void Dispose()
        {
            client = null;
        }

        /// <summary>
        /// Returns false without starting a request when the wrapper is not initialized or
        /// disposed, or when cities is null or empty. Otherwise the mode chosen in Initialize
        /// selects the current-weather or forecast call, and callback is passed as the state object
        /// so the private callback can recover it. The return value only tells whether the client
        /// handed back an IAsyncResult, not whether the request succeeded.
        /// </summary>
        public bool GetAsync(DateTime dtFrom, List<int> cities, MetricDegrees metric, Language lang, WeatherCallback callback)
        {
            if (!_isInitialized) return false;
            if (client == null) return false;
            if (cities == null || cities.Count == 0) return false;

            IAsyncResult task = null;

            if (!_forecast)
                task = client.CurrentWeather.GetByCitiesId(WeatherMultiItemsCallback, callback, cities, metric, lang); 
            else
                task = client.Forecast.GetByCitiesId(ForecastMultiItemsCallback, callback, cities, true, metric, lang, null);

            return task != null;
        }

        /// <summary>
        /// Builds one Item per non-null response and skips null entries. Any exception, such as a
        /// missing City or LastUpdate, discards every item converted so far and yields an empty
        /// list, so results are all or nothing.
        /// </summary>
        private List<Item> GetWetherMultiItems(List<CurrentWeatherResponse> res)
        {
            List<Item> items = new List<Item>();
            if (res == null || res.Count == 0) return items;

            try
            {
                // парсим данные
                for (int i = 0; i < res.Count; i++ )
                {
                    CurrentWeatherResponse it = res[i];
                    if (it == null) continue;

                    Item item = new Item();
                    item.Id = it.City.Id.ToString();
                    item.Message = ParseWeatherMessage(it);
                    // Reads .Value directly, so a response without LastUpdate throws and triggers
                    // the catch below.
                    item.Datetime = it.LastUpdate.Value;
                    item.City = it.City.Name;
                    item.Image = it.Weather.Image;

                    items.Add(item);

                    item = null;
                }
            }
            catch
            {
                items = new List<Item>();
            }

            return items;
        }

        /// <summary>
        /// Single-response form of GetWetherMultiItems, giving a list of zero or one item with the
        /// same all-or-nothing handling.
        /// </summary>
        private List<Item> GetWetherItems(CurrentWeatherResponse res)
        {
            List<Item> items = new List<Item>();
            if (res == null) return items;

            try
            {
                // парсим данные

                Item item = new Item();
                item.Id = res.City.Id.ToString();
                item.Message = ParseWeatherMessage(res);
                item.Datetime = res.LastUpdate.Value;
                item.City = res.City.Name;
                item.Image = res.Weather.Image;

                items.Add(item);

                item = null;
            }
            catch
            {
                items = new List<Item>();
            }

            return items;
        }

        /// <summary>
        /// Forecast rows use the location name as both Id and City, take the conversion time in UTC
        /// as Datetime and carry no image; an exception empties the whole list, as in the weather
        /// case.
        /// </summary>
        private List<Item> GetForecastMultiItems(List<ForecastResponse> res)
        {
            List<Item> items = new List<Item>();
            if (res == null || res.Count == 0) return items;

            try
            {
                // парсим данные
                for (int i = 0; i < res.Count; i++)
                {
                    ForecastResponse it = res[i];
                    if (it == null) continue;

                    Item item = new Item();
                    item.Id = it.Location.Name;
                    item.Message = ParseForecastMessage(it);
                    item.Datetime = DateTime.UtcNow;
                    item.City = it.Location.Name;
                    item.Image = null;

                    items.Add(item);

                    item = null;
                }
            }
            catch
            {
                items = new List<Item>();
            }

            return items;
        }

        private List<Item> GetForecastItems(ForecastResponse res)
        {
            List<Item> items = new List<Item>();
            if (res == null) return items;

            try
            {
                // парсим данные

                Item item = new Item();
                item.Id = res.Location.Name;
                item.Message = ParseForecastMessage(res);
                item.Datetime = DateTime.UtcNow;
                item.City = res.Location.Name;
                item.Image = null;

                items.Add(item);

                item = null;
            }
            catch
            {
                items = new List<Item>();
            }

            return items;
        }

        /// <summary>
        /// Recovers the caller's WeatherCallback from state; the cast throws if state holds any
        /// other type. Since GetWetherMultiItems never returns null, the caller is always invoked
        /// once state is a delegate, even when there were no results.
        /// </summary>
        private void WeatherMultiItemsCallback(List<CurrentWeatherResponse> res, object state)
        {
            if (state == null) return;
            WeatherCallback clb = (WeatherCallback)state;
            if (clb == null) return;

            // парсим данные
            List<Item> items = GetWetherMultiItems(res);
            if (items == null) return;

            // возвращаем
            clb(items);
            items = null;
        }

        private void WeatherItemsCallback(CurrentWeatherResponse res, object state)
        {
            if (state == null) return;
            WeatherCallback clb = (WeatherCallback)state;
            if (clb == null) return;

            // парсим данные
            List<Item> items = GetWetherItems(res);
            if (items == null) return;

            // возвращаем
            clb(items);
            items = null;
        }

        private void ForecastItemsCallback(ForecastResponse res, object state)
        {
            if (state == null) return;
            WeatherCallback clb = (WeatherCallback)state;
            if (clb == null) return;

            // парсим данные
            List<Item> items = GetForecastItems(res);
            if (items == null) return;

            // возвращаем
            clb(items);
            items = null;
        }

        private void ForecastMultiItemsCallback(List<ForecastResponse> res, object state)
        {
            if (state == null) return;
            WeatherCallback clb = (WeatherCallback)state;
            if (clb == null) return;

            // парсим данные
            List<Item> items = GetForecastMultiItems(res);
            if (items == null) return;

            // возвращаем
            clb(items);
            items = null;
        }

        private string ParseForecastMessage(ForecastResponse res)
        {
            string sParsed = _message;

            if (string.IsNullOrEmpty(sParsed)) return sParsed;
            
            return sParsed;
        }

        /// <summary>
        /// Substitutes each known placeholder in the template; unknown placeholders stay as
        /// written. Every occurrence of a placeholder is replaced, and a null or empty template is
        /// returned unchanged.
        /// </summary>
        private string ParseWeatherMessage(CurrentWeatherResponse res)
        {
            string sParsed = _message;

            if (string.IsNullOrEmpty(sParsed)) return sParsed;
            if (res == null) return sParsed;

            // The suffix comes from the unit reported in the response, not from the metric
            // argument given to GetAsync.
            MetricDegrees metric = res.Temperature.SystemUnit;
            string sValue = TelneRel.EnumDescription.GetDescription((System.Enum)metric);

            // In the format "+#;-#;0" positives get a plus, negatives a minus, and anything that
            // rounds to zero prints as "0". With a Celsius suffix, 21.6 gives "+22°C", -3.4 gives
            // "-3°C" and 0.3 gives "0°C".
            sParsed = sParsed.Replace("{temperature}", res.Temperature.Value.ToString("+#;-#;0") + sValue);
            sParsed = sParsed.Replace("{min}", res.Temperature.Min.ToString("+#;-#;0") + sValue);
            sParsed = sParsed.Replace("{max}", res.Temperature.Max.ToString("+#;-#;0") + sValue);
            sParsed = sParsed.Replace("{description}", res.Weather.Value);
            sParsed = sParsed.Replace("{city}", res.City.Name);
            // Humidity and pressure use the default ToString with the unit text appended directly,
            // with no space in between.
            sParsed = sParsed.Replace("{humidity}", res.Humidity.Value.ToString() + res.Humidity.Unit);
            sParsed = sParsed.Replace("{pressure}", res.Pressure.Value.ToString() + res.Pressure.Unit);

            return sParsed;
        }

        /// <summary>
        /// Lists the placeholders ParseWeatherMessage understands, with the current DefaultFields
        /// first; a new list is built on each call, so callers may modify it.
        /// </summary>
        public static List<string> GetFields()
        {
            List<string> fields = new List<string>(new string[] { Wrapper.DefaultFields, "{min}", "{max}", "{description}", "{city}", "{humidity}", "{pressure}" });
            return fields;
        }
    }
}

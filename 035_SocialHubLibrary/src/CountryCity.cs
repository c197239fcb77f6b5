/*
 * Turns one tab-separated text row into a city record and lazily creates one shared manager. A row
 * must hold exactly five fields: id, name, latitude, longitude and country code. Other field
 * counts make Create return null, while a non-numeric id or coordinate makes Convert throw. The
 * static holder builds the manager on the first read of Instance and loads it from the embedded
 * resource before returning it.
 */
namespace SocialHubLibrary
{
    using System;
    using System.Globalization;

    /// <summary>
    /// A city of a country.
    /// </summary>
    public sealed class OpenWeatherMapCountryCity
    {
        public int Id { get; set; }
        public string Name { get; set; }
        public double Longitude { get; set; }
        public double Latitude { get; set; }
        public string CountryCode { get; set; }

        public static OpenWeatherMapCountryCity Create(string sRow)
        {
            OpenWeatherMapCountryCity city = null;

            if (string.IsNullOrEmpty(sRow)) return city;

            string[] sCity = sRow.Split('\t');
            if (sCity == null || sCity.Length != 5) return city;

            city = new OpenWeatherMapCountryCity();
            city.Id = Convert.ToInt32(sCity[0]);
            city.Name = sCity[1].Trim();
            // Invariant culture reads "48.85" as 48.85 whatever the machine's locale; latitude is
            // the third field and longitude the fourth.
            city.Latitude = Convert.ToDouble(sCity[2], CultureInfo.InvariantCulture.NumberFormat);
            city.Longitude = Convert.ToDouble(sCity[3], CultureInfo.InvariantCulture.NumberFormat);
            city.CountryCode = sCity[4].Trim();

            return city;
        }

        public override string ToString()
        {
            return this.Name;
        }
    }

    public static class OpenWeatherMapManagerSingleton
    {

        private static OpenWeatherMapManager _Instance;

        public static OpenWeatherMapManager Instance
        {
            get
            {
                if (_Instance == null)
                {
                    _Instance = new OpenWeatherMapManager();
                    _Instance.Load();
                }
                return _Instance;
            }
        }

        /// <summary>
        /// Becomes true once Instance has been read; reading this property neither creates nor
        /// loads the manager.
        /// </summary>
        public static bool IsInitialize
        {
            get { return _Instance != null; }
        }
    }
}

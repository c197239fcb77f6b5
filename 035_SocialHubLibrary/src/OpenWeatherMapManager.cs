/*
 * Holds one parsed city collection and fills it from one of two sources: Load reads text embedded
 * as a resource, and Download fetches the same kind of text from the web. Either way, an empty or
 * failed read yields an empty collection that replaces the previous one. The query methods call
 * Load first when nothing has been loaded, then delegate to the collection.
 */
namespace SocialHubLibrary
{
    using System;
    using System.Collections.Generic;
    using System.Text;
    using System.Xml.Serialization;
    using System.IO;
    using System.Net;

    public class OpenWeatherMapManager
    {
        private OpenWeatherMapCountryCities values = null;
        /// <summary>
        /// Used only by Download; the fetched text must follow the row layout the collection parser
        /// expects, with a first line that is skipped.
        /// </summary>
        private string _path = "http://openweathermap.org/help/city_list.txt";

        public OpenWeatherMapManager() { }

        public void Load()
        {
            string s = GetResourceFile();
            if (string.IsNullOrEmpty(s))
                this.values = new OpenWeatherMapCountryCities();
            else
                this.values = new OpenWeatherMapCountryCities(s);
        }

        /// <summary>
        /// Replaces the current data even when the download fails, so a network error leaves an
        /// empty collection rather than the earlier one.
        /// </summary>
        public void Download()
        {
            string s = GetCitiesFile();
            if (string.IsNullOrEmpty(s))
                this.values = new OpenWeatherMapCountryCities();
            else
                this.values = new OpenWeatherMapCountryCities(s);
        }

        /// <summary>
        /// Get all CountryCode valid.
        /// </summary>
        /// <returns>List of string CountryCode</returns>
        public List<string> GetCountryCodes()
        {
            List<string> ccs = new List<string>();

            if (this.values == null) this.Load();
            ccs = this.values.GetCountryCodes();

            return ccs;
        }

        /// <summary>
        /// Get all valid regional info.
        /// </summary>
        /// <returns>List of RegionInto (see <see cref="WeatherRegionInfo"/>)/></returns>
        public List<WeatherRegionInfo> GetRegionInfo()
        {
            List<WeatherRegionInfo> ris = new List<WeatherRegionInfo>();

            if (this.values == null) this.Load();
            ris = this.values.GetRegionInfo();

            return ris;
        }

        public List<OpenWeatherMapCountryCity> GetCities(string sCC)
        {
            List<OpenWeatherMapCountryCity> cities = new List<OpenWeatherMapCountryCity>();

            if (this.values == null) this.Load();
            cities = this.values.GetCityByCountryCode(sCC);

            return cities;
        }

        public OpenWeatherMapCountryCity GetCityById(int id)
        {
            OpenWeatherMapCountryCity city = null;

            // A negative id returns null before any load happens.
            if (id < 0) return city;

            if (this.values == null) this.Load();
            city = this.values.GetCity(id);

            return city;
        }

        private string GetCitiesFile()
        {
            string path = string.Empty;
            using (WebClient client = new WebClient())
            {
                try
                {
                    // Decoded as UTF-8, so non-ASCII characters in city names are kept.
                    path = Encoding.UTF8.GetString(client.DownloadData(new Uri(_path)));
                }
                catch { path = string.Empty; }
            }
            // Any download or decoding error becomes an empty string here, which Download turns
            // into an empty collection.
            return path;
        }

        private string GetResourceFile()
        {
            string path = string.Empty;
            try
            {
                // A null resource string makes the StringReader constructor throw; the catch turns
                // that into an empty string.
                using (StringReader r = new StringReader(SocialHubLibrary.Properties.Resources.OpenWeatherMap))
                {
                    path = r.ReadToEnd();
                }
            }
            catch { path = string.Empty; }
            return path;
        }
    }
}

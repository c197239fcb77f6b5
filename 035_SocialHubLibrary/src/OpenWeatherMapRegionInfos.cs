/*
 * Maps each WeatherRegionInfo to its list of OpenWeatherMapCountryCity entries by wrapping a
 * Dictionary and forwarding the IDictionary members to it. Keys are hashed and compared through
 * WeatherRegionInfo's own GetHashCode and Equals, both based on Code, so two infos with the same
 * code count as one key. Each member first checks for a null inner dictionary and then returns
 * null, false or 0, or does nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SocialHubLibrary {
	public class OpenWeatherMapRegionInfos : IDictionary<WeatherRegionInfo, List<OpenWeatherMapCountryCity>> {
		private Dictionary<WeatherRegionInfo, List<OpenWeatherMapCountryCity>> riCities = null;

		public OpenWeatherMapRegionInfos() {
			riCities = new Dictionary<WeatherRegionInfo, List<OpenWeatherMapCountryCity>>();
		}

		public List<OpenWeatherMapCountryCity>	this[
					WeatherRegionInfo	key] {
			get {
				if (riCities == null)
					return null;
				// Scans the entries for an equal non-null key. When none matches, First throws
				// InvalidOperationException rather than KeyNotFoundException.
				return riCities.First(x => (x.Key != null) && x.Key.Equals(key)).Value;
			}
			set {
				if (riCities == null)
					return;
				// Adds the key, or replaces the list already stored under it.
				riCities[key] = value;
			}
		}

		public ICollection<WeatherRegionInfo> Keys {
			get {
				if (riCities == null)
					return null;
				return riCities.Keys;
			}
		}
		public ICollection<List<OpenWeatherMapCountryCity>> Values {
			get {
				if (riCities == null)
					return null;
				return riCities.Values;
			}
		}
		public int Count {
			get {
				if (riCities == null)
					return 0;
				return riCities.Count;
			}
		}
		public bool IsReadOnly {
			get {
				return false;
			}
		}

		public void Add(
					WeatherRegionInfo	key,
					List<OpenWeatherMapCountryCity>
										value) {
			if (riCities == null)
				return;
			// Dictionary.Add throws ArgumentException when an equal key already exists.
			riCities.Add(key, value);
		}
		public bool ContainsKey(
					WeatherRegionInfo	key) {
			if (riCities == null)
				return false;
			// A linear scan using the same Code-based Equals that the dictionary uses.
			return riCities.Keys.Any(x => x.Equals(key));
		}
		public bool Remove(
					WeatherRegionInfo	key) {
			if (riCities == null)
				return false;
			return riCities.Remove(key);
		}
		public bool TryGetValue(
					WeatherRegionInfo	key, out
					List<OpenWeatherMapCountryCity>
										value) {
			value = null;
			if (riCities == null)
				return false;
			return riCities.TryGetValue(key, out value);
		}
		public void Add(
					KeyValuePair<WeatherRegionInfo, List<OpenWeatherMapCountryCity>>
										item) {
			if (riCities == null)
				return;
			riCities.Add(item.Key, item.Value);
		}
		public void Clear() {
			if (riCities == null)
				return;
			riCities.Clear();
		}
		public bool Contains(
					KeyValuePair<WeatherRegionInfo, List<OpenWeatherMapCountryCity>>
										item) {
			if (riCities == null)
				return false;
			if (item.Key == null)
				return false;
			// Only the key is checked; the list in item is ignored.
			return ContainsKey(item.Key);
		}
		public void CopyTo(
					KeyValuePair<WeatherRegionInfo, List<OpenWeatherMapCountryCity>>[]
										array, int
										arrayIndex) {
			if (riCities == null)
				return;
			if (array == null)
				return;
			// Copies only when arrayIndex is 0; any other index leaves the array unchanged.
			if (arrayIndex != 0)
				return;
			// Entries are copied from this dictionary into the array.
			((ICollection<KeyValuePair<WeatherRegionInfo, List<OpenWeatherMapCountryCity>>>)riCities).CopyTo(array, arrayIndex);
		}
		public bool Remove(
					KeyValuePair<WeatherRegionInfo, List<OpenWeatherMapCountryCity>>
										item) {
			if (riCities == null)
				return false;
			if (item.Key == null)
				return false;
			// Removes by key alone, whatever list item holds.
			return Remove(item.Key);
		}
		public IEnumerator<KeyValuePair<WeatherRegionInfo, List<OpenWeatherMapCountryCity>>>
										GetEnumerator() {
			if (riCities == null)
				return null;
			return riCities.GetEnumerator();
		}
		System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() {
			if (riCities == null)
				return null;
			return riCities.GetEnumerator();
		}
	}
}

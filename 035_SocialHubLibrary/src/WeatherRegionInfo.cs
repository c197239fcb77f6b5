/*
 * Describes a region by its country code and the display name looked up for that code. It has two
 * notions of sameness: Equals and GetHashCode go by Code, while CompareTo and
 * WeatherRegionInfoComparer go by Name. A code missing from CountryCodes gives an empty Name, so
 * IsNullOrEmpty is true for it even when Code is set.
 */
using System;
using System.Collections.Generic;

namespace SocialHubLibrary {
	/// <summary>
	/// Country details for multi-language support
	/// </summary>
	public class WeatherRegionInfo : IComparable {
		/// <summary>
		/// Shared instance whose code and name are both empty.
		/// </summary>
		public static readonly WeatherRegionInfo
			Empty = new WeatherRegionInfo(string.Empty);

		/////////////////////////////////////////////////////////////////
		//	Constructors
		/////////////////////////////////////////////////////////////////
		public WeatherRegionInfo(
					string				cc) {
			// Name is resolved only here; assigning Code later leaves Name unchanged.
			Name = GetCoutry(cc);
			Code = cc;
		}

		public string Name { get; set; }
		public string Code { get; set; }

		public override string ToString() {
			return Name;
		}

		public bool IsNullOrEmpty() {
			return string.IsNullOrEmpty(Name);
		}

		public int CompareTo(object obj) {
			if (obj == null)
				return 1;

			WeatherRegionInfo ccr = obj as WeatherRegionInfo;
			// This instance sorts after null and before any object of another type.
			if (ccr == null)
				return -1;
			return string.Compare(Name, ccr.Name);
		}

		public override bool Equals(object obj) {
			if (obj == null)
				return false;

			WeatherRegionInfo ccr = obj as WeatherRegionInfo;
			if (ccr == null)
				return false;

			// string.Compare is case-sensitive here, so "de" and "DE" are different regions; two
			// null codes are equal.
			return string.Compare(Code, ccr.Code) == 0;
		}

		public override int GetHashCode() {
			return (Code ?? string.Empty).GetHashCode();
		}

		/////////////////////////////////////////////////////////////////
		//	Private methods
		/////////////////////////////////////////////////////////////////
		private string GetCoutry(
					string				cc) {
			if (string.IsNullOrEmpty(cc))
				return string.Empty;

			// The code is looked up exactly as given; a code that is not present gives an empty
			// name.
			if (OpenWeatherMapCountryCities.CountryCodes.ContainsKey(cc))
				return OpenWeatherMapCountryCities.CountryCodes[cc];

			return string.Empty;
		}
	}

	/// <summary>
	/// Compares region details by name
	/// </summary>
	public class WeatherRegionInfoComparer : IEqualityComparer<WeatherRegionInfo> {
		#region IEqualityComparer<WeatherRegionInfo> Members
		public bool Equals(WeatherRegionInfo x, WeatherRegionInfo y) {
			if (x == null & y != null)
				return false;
			if (y == null & x != null)
				return false;
			// Two nulls are equal; a null and a non-null are not.
			if (y == null & x == null)
				return true;

			return string.Compare(x.Name, y.Name) == 0;
		}

		public int GetHashCode(WeatherRegionInfo obj) {
			if (obj == null)
				return 0;
			// Hashes Name to match Equals, treating a null name as empty.
			return (obj.Name ?? string.Empty).GetHashCode();
		}

		#endregion
	}
}

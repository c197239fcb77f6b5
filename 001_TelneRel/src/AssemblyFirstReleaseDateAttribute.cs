/*
 * Stores a first-release date string on an assembly and hands it back exactly as given, without
 * parsing. The reader takes the last matching attribute and returns an empty string when the
 * assembly is null or carries none.
 */
using System;
using System.Reflection;

namespace TelneRel {
	[AttributeUsage(AttributeTargets.Assembly)]
	public class AssemblyFirstReleaseDateAttribute : Attribute {
		private string firstReleaseDate;

		public string FirstReleaseDate {
			get { return firstReleaseDate; }
		}

		public AssemblyFirstReleaseDateAttribute(string sFirstReleaseDate) {
			// Stored as passed, so a null argument is later returned as null.
			firstReleaseDate = sFirstReleaseDate;
		}

		public static string GetAssemblyFirstReleaseDate(Assembly a) {
			if (a == null)
				return string.Empty;

			object[] attributes = a.GetCustomAttributes(typeof(AssemblyFirstReleaseDateAttribute), false);

			if (attributes == null || attributes.Length == 0)
				return string.Empty;

			AssemblyFirstReleaseDateAttribute attribute = (attributes[attributes.Length - 1] as AssemblyFirstReleaseDateAttribute);

			if (attribute == null)
				return string.Empty;

			string frDate = attribute.FirstReleaseDate;

			attribute = null;

			return frDate;
		}
	}
}

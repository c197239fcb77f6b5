/*
 * Stores a build timestamp string on an assembly and turns it into a DateTime. The last matching
 * attribute found is used. A missing, empty, wrongly sized or unparsable string falls back to the
 * assembly file's last write time, and a null assembly gives the current time.
 */
using System;
using System.IO;
using System.Reflection;

namespace TelneRel {
	[AttributeUsage(AttributeTargets.Assembly)]
	public class AssemblyDateTimeAttribute : Attribute {
		private string dtDatetime;

		public string Datetime {
			get { return dtDatetime; }
		}

		public AssemblyDateTimeAttribute(string sAssemblyDatetime) {
			dtDatetime = sAssemblyDatetime;
		}

		public static DateTime GetAssemblyBuildDate(Assembly a) {
			if (a == null)
				return DateTime.Now;

			object[] attributes = a.GetCustomAttributes(typeof(AssemblyDateTimeAttribute), false);
			DateTime bDate = File.GetLastWriteTime(a.Location);

			if (attributes == null || attributes.Length == 0)
				return bDate;

			AssemblyDateTimeAttribute attribute = (attributes[attributes.Length - 1] as AssemblyDateTimeAttribute);

			if (attribute == null)
				return bDate;

			string dt = attribute.Datetime;

			if (string.IsNullOrEmpty(dt))
				return bDate;

			// The string must be exactly 15 characters; the character at index 8 is a separator
			// and is never parsed.
			if (dt.Length != 15)
				return bDate;

			// year, month, day, hour, minute, second
			// 0123-4567-8901-2345
			// 20090606-120000
			try {
				// Out-of-range or non-numeric parts throw here and are swallowed, leaving bDate at
				// the file's last write time.
				bDate = new DateTime(
					Convert.ToInt32(dt.Substring(0, 4)),
					Convert.ToInt32(dt.Substring(4, 2)),
					Convert.ToInt32(dt.Substring(6, 2)),
					Convert.ToInt32(dt.Substring(9, 2)),
					Convert.ToInt32(dt.Substring(11, 2)),
					Convert.ToInt32(dt.Substring(13, 2)));
			}
			catch {
			}
			finally {
				attribute = null;
			}

			return bDate;
		}
	}
}

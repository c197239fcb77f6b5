using System.Net;
using System.Text.RegularExpressions;

namespace TelneRel.Functions.Validation
{
    /// <summary>
    /// Checks of what a user types.
    /// </summary>
    public static class LibValidation
    {
        public static bool IsEmail(string sText)
        {
            return !string.IsNullOrEmpty(sText) && Regex.IsMatch(sText.Trim(), @"^[^@\s]+@[^@\s]+\.[^@\s]+$");
        }

        /// <summary>Four dot-separated numbers from 0 to 255, e.g. "127.0.0.1".</summary>
        public static bool IsIP4Address(string sText)
        {
            if (string.IsNullOrEmpty(sText)) return false;
            string[] parts = sText.Trim().Split('.');
            if (parts.Length != 4) return false;
            foreach (string part in parts)
            {
                int n;
                if (part.Length == 0 || part.Length > 3 || !int.TryParse(part, out n) || n < 0 || n > 255) return false;
            }
            return true;
        }
    }
}

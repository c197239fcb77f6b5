using System;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Text;
using Microsoft.VisualBasic;

namespace TelneRel.Extensions
{
    /// <summary>
    /// Conversions and small edits of strings. A conversion of a text that is no number, date or
    /// boolean gives 0, DateTime.MinValue or false instead of throwing.
    /// </summary>
    public static class StringExtension
    {
        /// <summary>Reads a number written with a dot or with a comma as decimal separator.</summary>
        public static double ToDouble(this string s)
        {
            double d;
            if (string.IsNullOrWhiteSpace(s)) return 0d;
            s = s.Trim();
            if (double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d) && s.IndexOf(',') < 0) return d;
            if (double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, out d)) return d;
            if (double.TryParse(s.Replace(',', '.'), NumberStyles.Float, CultureInfo.InvariantCulture, out d)) return d;
            return 0d;
        }

        public static float ToFloat(this string s) { return (float)s.ToDouble(); }

        /// <summary>The number rounded to the nearest whole number.</summary>
        public static int ToInt(this string s) { return (int)Math.Round(s.ToDouble()); }

        /// <summary>"1", "true", "yes", "on" (any case) and any other non-zero number are true.</summary>
        public static bool ToBool(this string s)
        {
            if (string.IsNullOrWhiteSpace(s)) return false;
            s = s.Trim();
            bool b;
            if (bool.TryParse(s, out b)) return b;
            if (s.Equals("yes", StringComparison.OrdinalIgnoreCase) || s.Equals("on", StringComparison.OrdinalIgnoreCase)) return true;
            return s.ToDouble() != 0d;
        }

        public static DateTime ToDateTime(this string s)
        {
            DateTime dt;
            if (!string.IsNullOrWhiteSpace(s) && DateTime.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, out dt)) return dt;
            if (!string.IsNullOrWhiteSpace(s) && DateTime.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt)) return dt;
            return DateTime.MinValue;
        }

        /// <summary>A colour stored as its OLE number (ColorTranslator.ToOle); Color.Empty for any other text.</summary>
        public static Color ToColor(this string s)
        {
            int ole;
            if (!int.TryParse((s ?? string.Empty).Trim(), out ole)) return Color.Empty;
            return ColorTranslator.FromOle(ole);
        }

        /// <summary>The first n characters (all of them when the text is shorter).</summary>
        public static string Left(this string s, int n)
        {
            if (s == null) return null;
            if (n <= 0) return string.Empty;
            return s.Length <= n ? s : s.Substring(0, n);
        }

        /// <summary>The last n characters (all of them when the text is shorter).</summary>
        public static string Right(this string s, int n)
        {
            if (s == null) return null;
            if (n <= 0) return string.Empty;
            return s.Length <= n ? s : s.Substring(s.Length - n);
        }

        /// <summary>The text between two quote marks, double quotes unless another mark is given.</summary>
        public static string Quote(this string s, string quote = "\"")
        {
            return quote + s + quote;
        }

        /// <summary>The text without the given ending, when it ends so.</summary>
        public static string RemoveLast(this string s, string ending)
        {
            if (string.IsNullOrEmpty(s) || string.IsNullOrEmpty(ending) || !s.EndsWith(ending, StringComparison.Ordinal)) return s;
            return s.Substring(0, s.Length - ending.Length);
        }

        /// <summary>The number written with a dot as decimal separator, whatever the culture's separator.</summary>
        public static string ReplaceDecimalSeparatorWithDot(this string s)
        {
            if (string.IsNullOrEmpty(s)) return s;
            string sep = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            return sep == "." ? s : s.Replace(sep, ".");
        }

        /// <summary>Replaces only the first occurrence.</summary>
        public static string ReplaceFirst(this string s, string oldValue, string newValue)
        {
            if (string.IsNullOrEmpty(s) || string.IsNullOrEmpty(oldValue)) return s;
            int i = s.IndexOf(oldValue, StringComparison.Ordinal);
            return i < 0 ? s : s.Substring(0, i) + newValue + s.Substring(i + oldValue.Length);
        }

        /// <summary>Replaces every occurrence, comparing as the comparison says.</summary>
        public static string Replace(this string s, string oldValue, string newValue, StringComparison comparison)
        {
            if (string.IsNullOrEmpty(s) || string.IsNullOrEmpty(oldValue)) return s;
            StringBuilder sb = new StringBuilder();
            int start = 0, i;
            while ((i = s.IndexOf(oldValue, start, comparison)) >= 0)
            {
                sb.Append(s, start, i - start).Append(newValue);
                start = i + oldValue.Length;
            }
            return sb.Append(s, start, s.Length - start).ToString();
        }

        public static string UppercaseFirst(this string s)
        {
            if (string.IsNullOrEmpty(s)) return s;
            return char.ToUpper(s[0]) + s.Substring(1);
        }

        /// <summary>True when the text is a number, as Visual Basic's IsNumeric says.</summary>
        public static bool IsNumeric(this string s) { return Information.IsNumeric(s); }

        /// <summary>True when the text is a whole number made of digits only.</summary>
        public static bool IsANumber(this string s)
        {
            if (string.IsNullOrEmpty(s)) return false;
            foreach (char c in s)
                if (!char.IsDigit(c)) return false;
            return true;
        }

        /// <summary>The digits of the text, in order, without anything else.</summary>
        public static string ExtractNumbers(this string s)
        {
            if (string.IsNullOrEmpty(s)) return string.Empty;
            StringBuilder sb = new StringBuilder();
            foreach (char c in s)
                if (char.IsDigit(c)) sb.Append(c);
            return sb.ToString();
        }

        /// <summary>At most maxLength characters of the text.</summary>
        public static string Truncate(string s, int maxLength)
        {
            if (string.IsNullOrEmpty(s) || s.Length <= maxLength) return s;
            return s.Substring(0, maxLength);
        }

        /// <summary>The source line where the exception was thrown, or 0 when no line is known.</summary>
        public static int LineNumber(this Exception e)
        {
            if (e == null) return 0;
            StackFrame frame = new StackTrace(e, true).GetFrame(0);
            int line = frame == null ? 0 : frame.GetFileLineNumber();
            if (line > 0 || string.IsNullOrEmpty(e.StackTrace)) return line;
            int at = e.StackTrace.LastIndexOf(":line ", StringComparison.Ordinal);
            int n;
            return at >= 0 && int.TryParse(e.StackTrace.Substring(at + 6).Split('\r', '\n')[0], out n) ? n : 0;
        }
    }
}

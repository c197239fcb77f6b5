/*
 * Carries one received email's sender, body, time and attached picture or media, plus a numeric Id
 * derived from Guid.
 */
using System;
using System.Globalization;

namespace EmailWrapper
{
    public class Message
    {
        #region "properties"
        public string Guid { get; set; }
        public double Id
        {
            get
            {
                double id = 0;
                if (String.IsNullOrEmpty(Guid))
                    return id;
                // Underscores become decimal points and only digits with one point are accepted,
                // so "12_5" gives 12.5 while "-3" or "abc" gives 0.
                if (!Double.TryParse(Guid.Replace('_', '.'), NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out id))
                    return 0;
                return id;
            }
        }
        public String From { get; set; }
        public String Body { get; set; }
        public DateTime Datetime { get; set; }
        public EmailWrapper.Picture Picture { get; set; }
        public EmailWrapper.Media Media { get; set; }
        #endregion
    }
}

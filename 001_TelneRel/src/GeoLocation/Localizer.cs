/*
 * Finds where an IP address is by fetching an XML reply from a web lookup service and mapping the
 * first query element into a LocationInfo, whose position comes through GetFloat. LocationInfo
 * groups the plain location strings with nested TimezoneInfo and LatLongInfo objects. Static
 * helpers convert a decimal-degree coordinate to an AngleLatLogInfo of whole degrees, whole
 * minutes and seconds and back, with the sign carried by one part so the two directions reverse
 * each other.
 */
using TelneRel.VBLikeFunction;
using System;
using System.IO;
using System.Net;
using System.Linq;
using System.Xml.Linq;

namespace TelneRel.GeoLocation
{
    public class LocationInfo
    {
        public string CountryCode { get; set; }
        public string CountryName { get; set; }
        public string RegionName { get; set; }
        public string CityName { get; set; }
        public string ZipPostalCode { get; set; }
        public TimezoneInfo Timezone { get; set; }
        public LatLongInfo Position { get; set; }

        /// <summary>
        /// Nested objects start non-null, but the lookup's projection replaces the strings and
        /// Position, so a string there is null wherever the reply lacks its element.
        /// </summary>
        public LocationInfo()
        {
            CountryCode = "";
            CountryName = "";
            RegionName = "";
            CityName = "";
            ZipPostalCode = "";
            Timezone = new TimezoneInfo();
            Position = new LatLongInfo();
        }
    }

    public class TimezoneInfo
    {
        public string TimezoneName { get; set; }
        public float Gmtoffset { get; set; }
        public bool Dstoffset { get; set; }

        public TimezoneInfo()
        {
            TimezoneName = "";
            Gmtoffset = 0f;
            Dstoffset = false;
        }
    }

    public class LatLongInfo
    {
        public double Latitude { get; set; }
        public double Longitude { get; set; }
        public LatLongInfo()
        {
            Latitude = 0;
            Longitude = 0;
        }
    }

    /// <summary>
    /// Degrees-minutes-seconds form exchanged by the GeoLocalizer converters; as ConvertGPSToAngle
    /// fills it, at most one part is negative.
    /// </summary>
    public class AngleLatLogInfo
    {
        public int Angle { get; set; }
        public int Minutes { get; set; }
        public double Seconds { get; set; }

        public AngleLatLogInfo()
        {
            Angle = 0;
            Minutes = 0;
            Seconds = 0;
        }
    }

    public class GeoLocalizer
    {
        /// <summary>
        /// The lookup service's address, {0} standing for the IP address asked; a run points it at
        /// a local server.
        /// </summary>
        public string ServiceUrl { get; set; } = "http://ip-api.com/xml/{0}";

        public LocationInfo HostIpToLocation(String ip)
        {
            // A ServiceUrl without {0} ignores the ip, and stray braces make String.Format throw
            // FormatException.
            string url = String.Format(ServiceUrl, ip);
            HttpWebRequest webrequest = (HttpWebRequest)WebRequest.Create(url);
            LocationInfo info;
            // A failing HTTP status makes GetResponse throw WebException, which this method does
            // not catch.
            using (HttpWebResponse response = (HttpWebResponse)webrequest.GetResponse())
            using (StreamReader streamreader = new StreamReader(response.GetResponseStream()))
            {
                XDocument xmldocu = XDocument.Load(streamreader);
                // With no query element FirstOrDefault gives null, which is returned; Timezone is
                // never set here, so it keeps the default TimezoneInfo from the constructor.
                info = (from x in xmldocu.Descendants("query")
                        select new LocationInfo
                        {
                            CountryCode = (string)x.Element("countryCode"),
                            CountryName = (string)x.Element("country"),
                            RegionName = (string)x.Element("region"),
                            CityName = (string)x.Element("city"),
                            ZipPostalCode = (string)x.Element("zip"),
                            Position = new LatLongInfo()
                            {
                                Latitude = GetFloat(x.Element("lat")),
                                Longitude = GetFloat(x.Element("lon"))
                            }
                        }).FirstOrDefault();
            }
            return info;
        }

        /// <summary>
        /// The first part that is not zero carries the sign, and the others are never negative.
        /// The int cast truncates toward zero, so -12.51 gives Angle -12, Minutes 30 and Seconds
        /// about 36, within floating-point rounding, and -0.51 gives Angle 0 and Minutes -30.
        /// </summary>
        public static AngleLatLogInfo ConvertGPSToAngle(double dLocation)
        {
            AngleLatLogInfo objAngle = null;
            objAngle = new AngleLatLogInfo();
            objAngle.Angle = (int)dLocation;
            double dbMinutes = 0d;
            // Fractional part of the degrees as a positive number; for 12.51 this is about 0.51,
            // giving 30.6 minutes, Minutes 30 and Seconds about 36.
            dbMinutes = Math.Abs(dLocation - objAngle.Angle);
            double dbMinutesToSeconds = 0d;
            dbMinutesToSeconds = (dbMinutes * 60d);
            objAngle.Minutes = (int)dbMinutesToSeconds * (objAngle.Angle == 0 && dLocation < 0 ? -1 : 1);
            dbMinutes = Math.Abs(dbMinutesToSeconds - Math.Abs(objAngle.Minutes));
            // Seconds take the sign only when both higher parts are zero, so -0.005 gives (0, 0,
            // -18).
            objAngle.Seconds = (dbMinutes * 60d) * (objAngle.Angle == 0 && objAngle.Minutes == 0 && dLocation < 0 ? -1 : 1);
            return objAngle;
        }
        /// <summary>
        /// A null objAngle throws NullReferenceException.
        /// </summary>
        public static double ConvertAngleToGPS(AngleLatLogInfo objAngle)
        {
            return ConvertAngleToGPS(objAngle.Angle, objAngle.Minutes, objAngle.Seconds);
        }

        /// <summary>
        /// A negative part gives its sign to the whole sum, so (-12, 30, 36) gives
        /// -(12 + 0.5 + 0.01) = -12.51 and (0, -30, 36) gives -0.51.
        /// </summary>
        public static double ConvertAngleToGPS(int iAngle, int iMinutes, double dSeconds)
        {
            return (Math.Abs(iAngle) + (Math.Abs(iMinutes) / 60d) + (Math.Abs(dSeconds) / 3600)) * (iAngle < 0 || iMinutes < 0 || dSeconds < 0 ? -1 : 1);
        }


        /// <summary>
        /// A missing lat or lon element gives 0, so Position falls back to 0 rather than failing;
        /// present text goes through Val and its result is cast to double.
        /// </summary>
        private double GetFloat(XElement sValue)
        {
            double dbValue = 0d;
            if (sValue == null)
                return dbValue;
            dbValue = (double)VBLikeFunction.VBLikeFunction.Val(sValue.Value);
            return dbValue;            
        }

    }
}

/*
 * Saves and restores a weather plugin object's settings as child elements of an XML element. Value
 * holds the object. Get adds one child per setting after the base element is built, and Set reads
 * those children back before passing the element on to the base class. Booleans and enums are
 * stored as integers, and the city list is stored as a comma-separated string. Both methods do
 * their work only once Value holds an OpenWeatherMap.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.Linq;
using TelneRel.Functions.XML;
using TelneRel.VBLikeFunction;
using SocialHubLibrary;
using OpenWeatherMapWrapper;

namespace SHOpenWeatherMap
{
	public class OpenWeatherMapXmlSettings : PluginXmlSettings
	{
		private OpenWeatherMap _weather;
		public override object Value
		{
			get
			{
				return _weather;
			}
			set
			{
				// Assigning anything that is not an OpenWeatherMap leaves the field null. Get then
				// returns only the base element, and Set returns false.
				_weather = value as OpenWeatherMap;
			}
		}

		public override XmlElement Get(XmlDocument xmlDoc, string sName)
		{
			XmlElement xmlElem = base.Get(xmlDoc, sName);
			if (_weather == null)
				return xmlElem;
			// Each setting becomes a child element named after it. Booleans are written as "1" or
			// "0" through Convert.ToInt32, and enums as their underlying number.
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "TcpCommand", _weather.TcpCommand));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatar", Convert.ToInt32(_weather.MergeAvatar).ToString()));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarPosition", Convert.ToInt32(_weather.MergeAvatarPosition).ToString()));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarScale", Convert.ToInt32(_weather.MergeAvatarScale).ToString()));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideImage", Convert.ToInt32(_weather.HideImage).ToString()));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideSender", Convert.ToInt32(_weather.HideSender).ToString()));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideBody", Convert.ToInt32(_weather.HideBody).ToString()));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MessageFormat", _weather.MessageFormat));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "LastCountry", _weather.LastCountry));
			// For example, cities 2643743 and 5128581 are written as "2643743,5128581", and an
			// empty list gives an empty string.
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Cities", String.Join(",", _weather.Cities)));
			
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Metric", Convert.ToInt32(_weather.Metric).ToString()));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Language", Convert.ToInt32(_weather.Language).ToString()));
			xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "ForecastSearch", Convert.ToInt32(_weather.ForecastSearch).ToString()));
			return xmlElem;
		}

		public override bool Set(XmlElement xmlElem)
		{
			// Both guards return false before any setting or the base class is touched.
			if (xmlElem == null)
				return false;
			if (_weather == null)
				return false;
			XmlNode xNode;
			// GetElementsByTagName searches all descendants, so the first matching element at any
			// depth is used. A missing element leaves the current value unchanged.
			xNode = xmlElem.GetElementsByTagName("TcpCommand").Item(0);
			if (xNode != null)
				_weather.TcpCommand = xNode.InnerText;
			xNode = xmlElem.GetElementsByTagName("MergeAvatar").Item(0);
			// The IsNumeric check skips non-numeric text, and any nonzero number reads as true.
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.MergeAvatar = Convert.ToBoolean(Convert.ToInt32(xNode.InnerText));

			xNode = xmlElem.GetElementsByTagName("MergeAvatarPosition").Item(0);
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.MergeAvatarPosition = (Anchor)Convert.ToInt32(xNode.InnerText);

			xNode = xmlElem.GetElementsByTagName("MergeAvatarScale").Item(0);
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.MergeAvatarScale = (ImageScale)Convert.ToInt32(xNode.InnerText);

			xNode = xmlElem.GetElementsByTagName("HideImage").Item(0);
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.HideImage = Convert.ToBoolean(Convert.ToInt32(xNode.InnerText));

			xNode = xmlElem.GetElementsByTagName("HideSender").Item(0);
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.HideSender = Convert.ToBoolean(Convert.ToInt32(xNode.InnerText));

			xNode = xmlElem.GetElementsByTagName("HideBody").Item(0);
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.HideBody = Convert.ToBoolean(Convert.ToInt32(xNode.InnerText));
			
			xNode = xmlElem.GetElementsByTagName("MessageFormat").Item(0);
			if (xNode != null) 
				_weather.MessageFormat = xNode.InnerText;

			xNode = xmlElem.GetElementsByTagName("LastCountry").Item(0);
			if (xNode != null) 
				_weather.LastCountry = xNode.InnerText;

			xNode = xmlElem.GetElementsByTagName("Cities").Item(0);
			int[] cities = null;
			if (xNode != null) 
				cities = xNode.InnerText.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(n => Convert.ToInt32(n)).ToArray();
			// Unlike the other settings, the city list is always replaced, so a missing Cities
			// element clears it instead of keeping the old cities.
			_weather.Cities = new List<int>();
			if (cities != null) 
				_weather.Cities.AddRange(cities);
			
			xNode = xmlElem.GetElementsByTagName("Metric").Item(0);
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.Metric = (MetricDegrees)Convert.ToInt32(xNode.InnerText);

			xNode = xmlElem.GetElementsByTagName("Language").Item(0);
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.Language = (OpenWeatherMapWrapper.Language)Convert.ToInt32(xNode.InnerText);
			
			xNode = xmlElem.GetElementsByTagName("ForecastSearch").Item(0);
			if (xNode != null && VBLikeFunction.IsNumeric(xNode.InnerText))
				_weather.ForecastSearch = Convert.ToBoolean(Convert.ToInt32(xNode.InnerText));
			// The base class's result becomes the method's result once all plugin settings have
			// been applied.
			return base.Set(xmlElem);
		}
	}
}

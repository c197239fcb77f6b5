/*
 * Writes a DJPro's settings as child elements under the element built by the plugin base class,
 * and reads them back into the same instance. Value holds the DJPro that both methods work on, so
 * it must be assigned before Get or Set does anything. Booleans are stored as the text 0 or 1.
 */
using System;
using System.Xml;

using TelneRel.Functions.XML;
using TelneRel.VBLikeFunction;


namespace SHDJPro
{
    public class DJProXmlSettings : SocialHubLibrary.PluginXmlSettings
    {
        private DJPro _dj;
        /// <summary>
        /// Assigning anything that is not a DJPro leaves _dj null, after which Get returns only the
        /// base element and Set returns false.
        /// </summary>
        public override object Value
        {
            get { return _dj; }
            set { _dj = value as DJPro; }
        }
        public override XmlElement Get(XmlDocument xmlDoc, string sName)
        {
            // The base element is built first so the DJPro fields become its children; with no
            // DJPro it is returned unchanged.
            XmlElement xeAttr = base.Get(xmlDoc, sName);

            if (_dj == null) return xeAttr;
            
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "TargetDir", _dj.TargetDir));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "CodePageEnconding", _dj.CodePageEnconding.ToString()));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "RadioPath", _dj.RadioPath));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Table", _dj.Table));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MaxProcesses", _dj.MaxProcesses.ToString()));
            // Convert.ToInt16 turns true into 1 and false into 0, so the flag is written as "1" or
            // "0".
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MediaEnabled", Convert.ToInt16(_dj.MediaEnabled).ToString()));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "AsVT", Convert.ToInt16(_dj.AsVT).ToString()));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "NotConvert", Convert.ToInt16(_dj.NotConvert).ToString()));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Hidden", Convert.ToInt16(_dj.Hidden).ToString()));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "NotConvert", Convert.ToInt16(_dj.NotConvert).ToString()));
            xeAttr.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "LTC", Convert.ToInt16(_dj.IsLTC).ToString()));
            return xeAttr;
        }

        public override bool Set(XmlElement xmlElem)
        {
            // With no element or no target there is nothing to fill, so false is returned and the
            // base settings are not read either.
            if (xmlElem == null) return false;
            if(_dj == null) return false;

            // Item(0) takes the first matching element anywhere below xmlElem; when the tag is
            // absent it gives null and the current value stays.
            XmlNode xe = xmlElem.GetElementsByTagName("TargetDir").Item(0);
            if (xe != null) _dj.TargetDir = xe.InnerText;

            xe = xmlElem.GetElementsByTagName("CodePageEnconding").Item(0);
            if (xe != null) if (VBLikeFunction.IsNumeric(xe.InnerText)) _dj.CodePageEnconding = Convert.ToInt32(xe.InnerText);
            
            xe = xmlElem.GetElementsByTagName("RadioPath").Item(0);
            if (xe != null) _dj.RadioPath = xe.InnerText;

            xe = xmlElem.GetElementsByTagName("Table").Item(0);
            if (xe != null) _dj.Table = xe.InnerText;

            xe = xmlElem.GetElementsByTagName("MaxProcesses").Item(0);
            if (xe != null) if (VBLikeFunction.IsNumeric(xe.InnerText)) _dj.MaxProcesses = Convert.ToInt32(xe.InnerText);

            xe = xmlElem.GetElementsByTagName("MediaEnabled").Item(0);
            // Any nonzero number counts as true, so "2" becomes 2 and then true; non-numeric text
            // leaves the flag as it was.
            if (xe != null) if (VBLikeFunction.IsNumeric(xe.InnerText)) _dj.MediaEnabled = Convert.ToBoolean(Convert.ToInt16(xe.InnerText));

            xe = xmlElem.GetElementsByTagName("AsVT").Item(0);
            if (xe != null) if (VBLikeFunction.IsNumeric(xe.InnerText)) _dj.AsVT = Convert.ToBoolean(Convert.ToInt16(xe.InnerText));

            xe = xmlElem.GetElementsByTagName("NotConvert").Item(0);
            if (xe != null) if (VBLikeFunction.IsNumeric(xe.InnerText)) _dj.NotConvert = Convert.ToBoolean(Convert.ToInt16(xe.InnerText));

            xe = xmlElem.GetElementsByTagName("LTC").Item(0);
            if (xe != null) if (VBLikeFunction.IsNumeric(xe.InnerText)) _dj.IsLTC = Convert.ToBoolean(Convert.ToInt16(xe.InnerText));

            xe = xmlElem.GetElementsByTagName("Hidden").Item(0);
            if (xe != null) if (VBLikeFunction.IsNumeric(xe.InnerText)) _dj.Hidden = Convert.ToBoolean(Convert.ToInt16(xe.InnerText));

            

            // DJPro fields are applied before the base settings, and the base result becomes the
            // overall result.
            return base.Set(xmlElem);
        }
    }
}

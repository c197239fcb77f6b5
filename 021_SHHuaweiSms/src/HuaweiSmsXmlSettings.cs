/*
 * Converts the settings of a HuaweiSms object to and from child elements of a plugin settings XML
 * element. Value holds the object that both directions read and write. Get appends one child
 * element per setting after what the base class builds. Set copies each child element it finds
 * back onto the object, then hands the element to the base class. Flags and enums are stored as
 * integer text, and the password goes through the library's encrypt and decrypt calls with the
 * same key text.
 */
using System;
using System.Xml;
using TelneRel.VBLikeFunction;
using TelneRel.Functions.XML;
using SocialHubLibrary;

namespace SHHuaweiSms
{
    /// <summary>
    /// The settings portion of the plugin
    /// </summary>
    public class HuaweiSmsXmlSettings : PluginXmlSettings
    {
        /// <summary>
        /// Stays null until Value is assigned a HuaweiSms; while null, Get writes only the base
        /// content and Set does nothing.
        /// </summary>
        private HuaweiSms _sms = null;
        /// <summary>
        /// The config of the plugin
        /// </summary>
        public override object Value
        {
            get { return _sms; }
            // The as cast turns any value that is not a HuaweiSms into null rather than throwing.
            set { _sms = value as HuaweiSms; }
        }
        /// <summary>
        /// Serializes the plugin config to string
        /// </summary>
        /// <param name="xmlDoc"></param>
        /// <param name="sName"></param>
        /// <returns></returns>
        public override XmlElement Get(XmlDocument xmlDoc, string sName)
        {
            XmlElement xmlElem = base.Get(xmlDoc, sName);

            // With no object to read, the element is returned holding only what the base class
            // added.
            if (_sms == null) return xmlElem;
            

            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "TcpCommand", _sms.TcpCommand));
            // Booleans are written as 0 or 1 through Convert.ToInt32, and enums as their
            // underlying integer, so true becomes "1".
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatar", Convert.ToInt32(_sms.MergeAvatar).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarPosition", Convert.ToInt32(_sms.MergeAvatarPosition).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarScale", Convert.ToInt32(_sms.MergeAvatarScale).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideImage", Convert.ToInt32(_sms.HideImage).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideSender", Convert.ToInt32(_sms.HideSender).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideBody", Convert.ToInt32(_sms.HideBody).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Username", _sms.Username));
            // The key is the decimal text of the hash code of "HUAWEI"; Set builds the same key
            // text to decrypt, so both sides must be changed together.
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Password", AbstractSource.EncryptPassword(_sms.Password,"HUAWEI".GetHashCode().ToString())));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Interval", _sms.Interval.ToString()));
            // The element name SmsDelete differs from the DeleteSms property, and Set reads the
            // same name back.
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "SmsDelete", Convert.ToInt32(_sms.DeleteSms).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HidePhoneNumber", Convert.ToInt32(_sms.HidePhoneNumber).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "IpAddress", _sms.IpAddress));
            return xmlElem;
        }

        /// <summary>
        /// Deserializes the plugin config from the given XmlElement
        /// </summary>
        /// <param name="xmlElem"></param>
        /// <returns></returns>
        public override bool Set(XmlElement xmlElem)
        {
            // Returns false without calling the base class when there is no element or no object
            // to fill.
            if (xmlElem == null) return false;

            if (_sms == null) return false;
            XmlNode xmlNode;
            // GetElementsByTagName searches all descendants and only the first match is used; a
            // missing element leaves the current property value as it is.
            xmlNode = xmlElem.GetElementsByTagName("TcpCommand").Item(0);
            if (xmlNode != null) _sms.TcpCommand = xmlNode.InnerText;
            xmlNode = xmlElem.GetElementsByTagName("MergeAvatar").Item(0);
            // Non-numeric text is skipped, and any non-zero number reads back as true, so "2"
            // gives true and "0" gives false.
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.MergeAvatar = Convert.ToBoolean(Convert.ToInt32(xmlNode.InnerText));
            xmlNode = xmlElem.GetElementsByTagName("MergeAvatarPosition").Item(0);
            // The integer is cast to the enum without a range check, so a value written by Get
            // round-trips unchanged.
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.MergeAvatarPosition = (Anchor)Convert.ToInt32(xmlNode.InnerText);
            xmlNode = xmlElem.GetElementsByTagName("MergeAvatarScale").Item(0);
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.MergeAvatarScale = (ImageScale)Convert.ToInt32(xmlNode.InnerText);
            xmlNode = xmlElem.GetElementsByTagName("HideImage").Item(0);
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.HideImage = Convert.ToBoolean(Convert.ToInt32(xmlNode.InnerText));
            xmlNode = xmlElem.GetElementsByTagName("HideSender").Item(0);
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.HideSender = Convert.ToBoolean(Convert.ToInt32(xmlNode.InnerText));
            xmlNode = xmlElem.GetElementsByTagName("HideBody").Item(0);
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.HideBody = Convert.ToBoolean(Convert.ToInt32(xmlNode.InnerText));
            xmlNode = xmlElem.GetElementsByTagName("Username").Item(0);
            if (xmlNode != null) _sms.Username = xmlNode.InnerText;
            xmlNode = xmlElem.GetElementsByTagName("Password").Item(0);
            if (xmlNode != null) _sms.Password = SocialHubLibrary.AbstractSource.DencryptPassword(xmlNode.InnerText, "HUAWEI".GetHashCode().ToString());
            xmlNode = xmlElem.GetElementsByTagName("Interval").Item(0);
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.Interval = Convert.ToInt32(xmlNode.InnerText);
            xmlNode = xmlElem.GetElementsByTagName("SmsDelete").Item(0);
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.DeleteSms = Convert.ToBoolean(Convert.ToInt32(xmlNode.InnerText));
            xmlNode = xmlElem.GetElementsByTagName("HidePhoneNumber").Item(0);
            if (xmlNode != null && VBLikeFunction.IsNumeric(xmlNode.InnerText)) _sms.HidePhoneNumber = Convert.ToBoolean(Convert.ToInt32(xmlNode.InnerText));
            xmlNode = xmlElem.GetElementsByTagName("IpAddress").Item(0);
            if (xmlNode != null) _sms.IpAddress = xmlNode.InnerText;
            // The base class reads its own part of the element last, and its result becomes the
            // return value.
            return base.Set(xmlElem);
        }

    }
}

/*
 * Saves an Email plugin's settings to XML and loads them back, on top of the shared plugin
 * settings handled by the base class. Value holds the Email object that both directions act on.
 * Get appends one child element per setting after the base element is built, and Set reads the
 * same element names back into that object before handing the element to the base. Booleans and
 * enums are stored as integer text, and the password is encrypted on write and decrypted on read
 * with the same key. Value must hold an Email before Get or Set does anything beyond the base
 * behaviour.
 */
using System;
using System.Xml;

using SocialHubLibrary;

using TelneRel.Functions.XML;
using TelneRel.VBLikeFunction;

namespace SHEmail
{
    public class EmailXmlSettings : PluginXmlSettings
    {
        /// <summary>
        /// The settings object that both Get and Set read and write; it stays null until Value is
        /// given an Email.
        /// </summary>
        private Email _email;

        public override object Value
        {
            get
            {
                return _email;
            }

            // A value that is not an Email is stored as null through the as cast, which makes Get
            // emit only the base element and Set return false.
            set
            {
                _email = value as Email;
            }
        }

        /// <summary>
        /// Builds the base element first, then appends the Email fields as child elements in a
        /// fixed order; each boolean becomes "1" or "0" and each enum its integer value, so an enum
        /// member with value 2 is written as "2".
        /// </summary>
        public override XmlElement Get(XmlDocument xmlDoc, string sName)
        {
            XmlElement xmlElem = base.Get(xmlDoc, sName);

            // Without an Email there is nothing to add, so the base element is returned as it is.
            if (_email == null)
                return xmlElem;

            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "TcpCommand", _email.TcpCommand));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatar", Convert.ToInt32(_email.MergeAvatar).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarPosition", Convert.ToInt32(_email.MergeAvatarPosition).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarScale", Convert.ToInt32(_email.MergeAvatarScale).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideImage", Convert.ToInt32(_email.HideImage).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideSender", Convert.ToInt32(_email.HideSender).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideBody", Convert.ToInt32(_email.HideBody).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Host", _email.Host));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Username", _email.Username));
            // The key is built from the hash code of a constant string; Set must build the
            // identical key to get the password back, so the two lines have to change together.
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Password", AbstractSource.EncryptPassword(_email.Password, "EMAIL".GetHashCode().ToString())));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Port", _email.Port.ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "SSL", Convert.ToInt32(_email.SSL).ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Interval", _email.Interval.ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Limit", _email.Limit.ToString()));
            xmlElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "LastDays", _email.LastDays.ToString()));

            return xmlElem;
        }

        /// <summary>
        /// Overwrites only the Email fields whose element is present, leaving the rest as they
        /// were, then returns whatever the base Set returns.
        /// </summary>
        public override bool Set(XmlElement xmlElem)
        {
            // Both null checks return false before the base Set runs, so base settings are not
            // loaded in these cases either.
            if (xmlElem == null)
                return false;

            if (_email == null)
                return false;

            XmlNode xmlNodeSetting;

            // GetElementsByTagName searches all descendants and Item(0) takes the first match, or
            // null when there is none, in which case the field is skipped.
            xmlNodeSetting = xmlElem.GetElementsByTagName("TcpCommand").Item(0);
            if (xmlNodeSetting != null)
                _email.TcpCommand = xmlNodeSetting.InnerText;

            xmlNodeSetting = xmlElem.GetElementsByTagName("MergeAvatar").Item(0);
            // Numeric text is read as an integer and any non-zero value becomes true, so "2" loads
            // as true and "0" as false; non-numeric text leaves the current value in place.
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.MergeAvatar = Convert.ToBoolean(Convert.ToInt32(xmlNodeSetting.InnerText));

            xmlNodeSetting = xmlElem.GetElementsByTagName("MergeAvatarPosition").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.MergeAvatarPosition = (Anchor)Convert.ToInt32(xmlNodeSetting.InnerText);

            xmlNodeSetting = xmlElem.GetElementsByTagName("MergeAvatarScale").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.MergeAvatarScale = (ImageScale)Convert.ToInt32(xmlNodeSetting.InnerText);

            xmlNodeSetting = xmlElem.GetElementsByTagName("HideImage").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.HideImage = Convert.ToBoolean(Convert.ToInt32(xmlNodeSetting.InnerText));

            xmlNodeSetting = xmlElem.GetElementsByTagName("HideSender").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.HideSender = Convert.ToBoolean(Convert.ToInt32(xmlNodeSetting.InnerText));

            xmlNodeSetting = xmlElem.GetElementsByTagName("HideBody").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.HideBody = Convert.ToBoolean(Convert.ToInt32(xmlNodeSetting.InnerText));

            xmlNodeSetting = xmlElem.GetElementsByTagName("Host").Item(0);
            if (xmlNodeSetting != null)
                _email.Host = xmlNodeSetting.InnerText;

            xmlNodeSetting = xmlElem.GetElementsByTagName("Username").Item(0);
            if (xmlNodeSetting != null)
                _email.Username = xmlNodeSetting.InnerText;

            xmlNodeSetting = xmlElem.GetElementsByTagName("Password").Item(0);
            // Reverses the encryption done in Get, using the same key string.
            if (xmlNodeSetting != null)
                _email.Password = AbstractSource.DencryptPassword(xmlNodeSetting.InnerText, "EMAIL".GetHashCode().ToString());

            xmlNodeSetting = xmlElem.GetElementsByTagName("Port").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.Port = Convert.ToInt32(xmlNodeSetting.InnerText);

            xmlNodeSetting = xmlElem.GetElementsByTagName("SSL").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.SSL = Convert.ToBoolean(Convert.ToInt32(xmlNodeSetting.InnerText));

            xmlNodeSetting = xmlElem.GetElementsByTagName("Interval").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.Interval = Convert.ToInt32(xmlNodeSetting.InnerText);

            xmlNodeSetting = xmlElem.GetElementsByTagName("Limit").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.Limit = Convert.ToInt32(xmlNodeSetting.InnerText);

            xmlNodeSetting = xmlElem.GetElementsByTagName("LastDays").Item(0);
            if (xmlNodeSetting != null && VBLikeFunction.IsNumeric(xmlNodeSetting.InnerText))
                _email.LastDays = Convert.ToInt32(xmlNodeSetting.InnerText);

            // Base settings are applied last, after every Email field has been read.
            return base.Set(xmlElem);
        }
    }
}

/*
 * Writes the settings of a Facebook object as child elements of the plugin's XML element and reads
 * them back. Value holds the object that both directions work on. Get builds the base element and
 * appends one child per property, while Set reads the same tag names back and then passes the
 * element to the base class. Flags are written as 0 or 1 and enums as their integer value. The
 * password goes through AbstractSource's encrypt call and comes back through its matching decrypt
 * call, both with the same key.
 */
using System;
using SocialHubLibrary;
using System.Xml;
using TelneRel.VBLikeFunction;
using TelneRel.Functions.XML;

namespace SHFacebook
{
    public class FacebookXmlSettings : PluginXmlSettings
    {
        /// <summary>
        /// Target of both Get and Set; while it is null, Get writes only the base settings and Set
        /// returns false.
        /// </summary>
        Facebook _fb = null;

        public override object Value
        {
            get
            {
                return _fb;
            }
            set
            {
                // The as cast turns any value that is not a Facebook into null rather than
                // throwing.
                _fb = value as Facebook;
            }
        }

        public override XmlElement Get(XmlDocument xmlDoc, string sName)
        {
            XmlElement eElement = base.Get(xmlDoc, sName);
            // The base element is still returned, so callers get a valid element even when no
            // Facebook object is attached.
            if (_fb == null) return eElement;

            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "TcpCommand", _fb.TcpCommand));

            // Convert.ToInt32 turns true into 1 and false into 0, and an enum into its underlying
            // integer, which is the form Set parses back.
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatar", Convert.ToInt32(_fb.MergeAvatar).ToString()));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarPosition", Convert.ToInt32(_fb.MergeAvatarPosition).ToString()));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarScale", Convert.ToInt32(_fb.MergeAvatarScale).ToString()));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideImage", Convert.ToInt32(_fb.HideImage).ToString()));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideSender", Convert.ToInt32(_fb.HideSender).ToString()));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideBody", Convert.ToInt32(_fb.HideBody).ToString()));

            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Email", _fb.Email));
            // The key is the hash code of this literal, written as a string; Set derives its key
            // the same way so that decryption gets the same key.
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Password", AbstractSource.EncryptPassword(_fb.Password,"FACEBOOK".GetHashCode().ToString())));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Interval", _fb.Interval.ToString()));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "LastDays", _fb.LastDays.ToString()));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MaximunPost", _fb.MaximunPost.ToString()));

            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "SearchForNewsFeeds",Convert.ToInt32(_fb.SearchForNewsFeeds).ToString()));

            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "FanPageMode", Convert.ToInt32(_fb.FanPageMode).ToString()));
            eElement.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "FanPageName", _fb.FanPageName));

            return eElement;
        }
        
        /// <summary>
        /// GetElementsByTagName searches all descendants, and only the first match for each tag is
        /// used. A missing tag, or non-numeric text in a numeric field, leaves the current property
        /// value unchanged.
        /// </summary>
        public override bool Set(XmlElement xmlElem)
        {
            if (xmlElem == null) return false;
            if (_fb == null) return false;

            // Text fields are copied as they are, so an empty element sets an empty string.
            XmlNode eElement = xmlElem.GetElementsByTagName("TcpCommand").Item(0);
            if (eElement != null)
                _fb.TcpCommand = eElement.InnerText;

            eElement = xmlElem.GetElementsByTagName("MergeAvatar").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.MergeAvatar = Convert.ToBoolean(Convert.ToInt32(eElement.InnerText));

            eElement = xmlElem.GetElementsByTagName("MergeAvatarPosition").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.MergeAvatarPosition = (Anchor)Convert.ToInt32(eElement.InnerText);

            eElement = xmlElem.GetElementsByTagName("MergeAvatarScale").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.MergeAvatarScale = (SocialHubLibrary.ImageScale)Convert.ToInt32(eElement.InnerText);

            eElement = xmlElem.GetElementsByTagName("HideImage").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.HideImage = Convert.ToBoolean(Convert.ToInt32(eElement.InnerText));

            eElement = xmlElem.GetElementsByTagName("HideSender").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.HideSender = Convert.ToBoolean(Convert.ToInt32(eElement.InnerText));
            
            eElement = xmlElem.GetElementsByTagName("HideBody").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.HideBody = Convert.ToBoolean(Convert.ToInt32(eElement.InnerText));

            eElement = xmlElem.GetElementsByTagName("Email").Item(0);
            if (eElement != null) 
                _fb.Email = eElement.InnerText;

            eElement = xmlElem.GetElementsByTagName("Password").Item(0);
            if (eElement != null) 
                _fb.Password = AbstractSource.DencryptPassword(eElement.InnerText, "FACEBOOK".GetHashCode().ToString());

            eElement = xmlElem.GetElementsByTagName("Interval").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.Interval = Convert.ToInt32(eElement.InnerText);

            eElement = xmlElem.GetElementsByTagName("LastDays").Item(0);
            if (eElement != null &&VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.LastDays = Convert.ToInt32(eElement.InnerText);

            eElement = xmlElem.GetElementsByTagName("MaximunPost").Item(0);
            if (eElement != null &&VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.MaximunPost = Convert.ToInt32(eElement.InnerText);

            eElement = xmlElem.GetElementsByTagName("SearchForNewsFeeds").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText)) 
                _fb.SearchForNewsFeeds = false;

            eElement = xmlElem.GetElementsByTagName("FanPageMode").Item(0);
            if (eElement != null && VBLikeFunction.IsNumeric(eElement.InnerText))
                _fb.FanPageMode = Convert.ToBoolean(Convert.ToInt32(eElement.InnerText));

            eElement = xmlElem.GetElementsByTagName("FanPageName").Item(0);
            if (eElement != null)
                _fb.FanPageName = eElement.InnerText;

            // The base settings are applied after the Facebook properties, and the base result
            // becomes the return value.
            return base.Set(xmlElem);
        }
    }
}

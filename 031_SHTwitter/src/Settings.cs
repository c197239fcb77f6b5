/*
 * Saves the settings of an X object as child elements of an XML element and loads them back.
 * XXmlSettings builds on PluginXmlSettings, calling base.Get before adding its children and
 * base.Set after reading them. TwitterXmlSettings writes the same children under a bare element it
 * creates itself. Booleans and enums are stored as integer text, and the password is stored
 * encrypted under a key taken from "TWITTER".GetHashCode(). Value must hold an X before Get or Set
 * has any effect; otherwise Get returns an element with no X children and Set returns false.
 */
using System;
using System.Windows.Forms;
using System.Xml;
using TelneRel.Functions.XML;
using TelneRel.VBLikeFunction;
using SocialHubLibrary;
using TwitterWrapper;

namespace SHTwitter
{
    public class XXmlSettings : PluginXmlSettings
    {
        /// <summary>
        /// Holds the X whose properties are written and overwritten; it stays null until Value is
        /// given an X.
        /// </summary>
        private X _tweet;

        public override object Value
        {
            get { return _tweet; }
            set
            {
                // The as cast turns any value that is not an X into null, which makes Get write no
                // X children and Set return false.
                _tweet = value as X;
            }
        }

        public override XmlElement Get(XmlDocument xmlDoc, string sName)
        {
            XmlElement tweetElem = base.Get(xmlDoc, sName);
            // With no X assigned, the element from base.Get is returned with no children added
            // here.
            if (_tweet == null) return tweetElem;
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "TcpCommand", _tweet.TcpCommand));
            // Convert.ToInt32 on a bool gives 1 or 0, so true is stored as "1" and false as "0",
            // which is the numeric form Set expects.
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatar", Convert.ToInt32(_tweet.MergeAvatar).ToString()));
            // Enums are stored as their underlying integer, and Set casts that integer back to the
            // enum, so reordering or renumbering Anchor changes what saved files mean.
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarPosition", Convert.ToInt32(_tweet.MergeAvatarPosition).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarScale", Convert.ToInt32(_tweet.MergeAvatarScale).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideImage", Convert.ToInt32(_tweet.HideImage).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideSender", Convert.ToInt32(_tweet.HideSender).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideBody", Convert.ToInt32(_tweet.HideBody).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Email", _tweet.Email));
            // The key is the text of the hash code of "TWITTER", and Set decrypts with the same
            // expression, so the two must be changed together or saved passwords will not come
            // back.
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Password", AbstractSource.EncryptPassword(_tweet.Password, "TWITTER".GetHashCode().ToString())));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Interval", _tweet.Interval.ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "LastDays", _tweet.LastDays.ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MaximunPost", _tweet.MaximunPost.ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HashTag", _tweet.HashTag));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Mention", _tweet.Mention));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "SenderName", Convert.ToInt32(_tweet.SenderName).ToString()));
            // The tag names differ from the property names here ("DeleteHashTagOnMessage" holds
            // DeleteHashTag), and Set looks them up by these exact names, so renaming a tag only
            // on one side loses that setting.
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "DeleteHashTagOnMessage", Convert.ToInt32(_tweet.DeleteHashTag).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "DeleteTagOnMessage", Convert.ToInt32(_tweet.DeleteTag).ToString()));
            return tweetElem;
        }
        /// <summary>
        /// Returns false when either the element or the X is missing, and otherwise returns
        /// whatever base.Set returns. The X properties are already changed by then, even if
        /// base.Set reports false.
        /// </summary>
        public override bool Set(XmlElement xmlElem)
        {
            if (xmlElem == null) return false;
            if (_tweet == null) return false;

            XmlNode tweetElem;

            // GetElementsByTagName searches every descendant, not only direct children, and
            // Item(0) takes the first match in document order or null when there is none. A
            // missing tag leaves the current property value untouched.
            tweetElem = xmlElem.GetElementsByTagName("TcpCommand").Item(0);
            if (tweetElem != null) _tweet.TcpCommand = tweetElem.InnerText;

            tweetElem = xmlElem.GetElementsByTagName("MergeAvatar").Item(0);
            // Only text that VBLikeFunction.IsNumeric accepts is converted. Any nonzero integer
            // reads as true; for example "2" becomes true and is written back as "1" by Get.
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.MergeAvatar = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("MergeAvatarPosition").Item(0);
            // The integer is cast to Anchor without a range check, so a number that matches no
            // named member is still stored as is.
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.MergeAvatarPosition = (Anchor)Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("MergeAvatarScale").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.MergeAvatarScale = (ImageScale)Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("HideImage").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.HideImage = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("HideSender").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.HideSender = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("HideBody").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.HideBody = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("Email").Item(0);
            if (tweetElem != null) _tweet.Email = tweetElem.InnerText;

            tweetElem = xmlElem.GetElementsByTagName("Password").Item(0);
            // Reverses the encryption from Get using the same key expression; the decrypted text
            // replaces Password whenever the tag is present.
            if (tweetElem != null) _tweet.Password = AbstractSource.DencryptPassword(tweetElem.InnerText, "TWITTER".GetHashCode().ToString());

            tweetElem = xmlElem.GetElementsByTagName("Interval").Item(0);
            // Interval, LastDays and MaximunPost take the integer as written, with no range limits
            // applied here.
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.Interval = Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("LastDays").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.LastDays = Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("MaximunPost").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.MaximunPost = Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("HashTag").Item(0);
            if (tweetElem != null) _tweet.HashTag = tweetElem.InnerText;

            tweetElem = xmlElem.GetElementsByTagName("Mention").Item(0);
            if (tweetElem != null) _tweet.Mention = tweetElem.InnerText;

            tweetElem = xmlElem.GetElementsByTagName("SenderName").Item(0);
            // Like the other enums, SenderName takes the stored integer cast to EnumTwitterUser
            // without a check.
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.SenderName = (EnumTwitterUser)Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("DeleteHashTagOnMessage").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.DeleteHashTag = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("DeleteTagOnMessage").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.DeleteTag = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            // Base settings are read last, after all X properties have been assigned.
            return base.Set(xmlElem);
        }
    }

    /// <summary>
    /// Reads and writes the same children as XXmlSettings, with the same tag names and encodings,
    /// but has no base class. Its methods do not override anything, so it cannot stand in for a
    /// PluginXmlSettings.
    /// </summary>
    public class TwitterXmlSettings 
    {
        private X _tweet;

        public object Value
        {
            get { return _tweet; }
            set
            {
                _tweet = value as X;
            }
        }

        public XmlElement Get(XmlDocument xmlDoc, string sName)
        {
            // The element named sName is created here directly. When no X is assigned, it is
            // returned empty.
            XmlElement tweetElem = xmlDoc.CreateElement(sName);
            if (_tweet == null) return tweetElem;
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "TcpCommand", _tweet.TcpCommand));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatar", Convert.ToInt32(_tweet.MergeAvatar).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarPosition", Convert.ToInt32(_tweet.MergeAvatarPosition).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MergeAvatarScale", Convert.ToInt32(_tweet.MergeAvatarScale).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideImage", Convert.ToInt32(_tweet.HideImage).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideSender", Convert.ToInt32(_tweet.HideSender).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HideBody", Convert.ToInt32(_tweet.HideBody).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Email", _tweet.Email));
            // The encryption key must match the one used by Set, and also the one in XXmlSettings
            // if the two classes are to read each other's output.
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Password", AbstractSource.EncryptPassword(_tweet.Password, "TWITTER".GetHashCode().ToString())));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Interval", _tweet.Interval.ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "LastDays", _tweet.LastDays.ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "MaximunPost", _tweet.MaximunPost.ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "HashTag", _tweet.HashTag));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Mention", _tweet.Mention));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "SenderName", Convert.ToInt32(_tweet.SenderName).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "DeleteHashTagOnMessage", Convert.ToInt32(_tweet.DeleteHashTag).ToString()));
            tweetElem.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "DeleteTagOnMessage", Convert.ToInt32(_tweet.DeleteTag).ToString()));
            return tweetElem;
        }
        /// <summary>
        /// Returns false only when the element or the X is null. Otherwise it returns true, even
        /// when none of the expected tags were found.
        /// </summary>
        public bool Set(XmlElement xmlElem)
        {
            if (xmlElem == null) return false;
            if (_tweet == null) return false;

            XmlNode tweetElem;

            // Each lookup takes the first matching descendant. Text tags such as TcpCommand,
            // Email, HashTag and Mention are copied without any numeric check.
            tweetElem = xmlElem.GetElementsByTagName("TcpCommand").Item(0);
            if (tweetElem != null) _tweet.TcpCommand = tweetElem.InnerText;

            tweetElem = xmlElem.GetElementsByTagName("MergeAvatar").Item(0);
            // A nonzero integer gives true and zero gives false; for example "0" becomes false.
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.MergeAvatar = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("MergeAvatarPosition").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.MergeAvatarPosition = (Anchor)Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("MergeAvatarScale").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.MergeAvatarScale = (ImageScale)Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("HideImage").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.HideImage = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("HideSender").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.HideSender = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("HideBody").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.HideBody = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("Email").Item(0);
            if (tweetElem != null) _tweet.Email = tweetElem.InnerText;

            tweetElem = xmlElem.GetElementsByTagName("Password").Item(0);
            // Decrypts with the same key expression used by Get.
            if (tweetElem != null) _tweet.Password = AbstractSource.DencryptPassword(tweetElem.InnerText, "TWITTER".GetHashCode().ToString());

            tweetElem = xmlElem.GetElementsByTagName("Interval").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.Interval = Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("LastDays").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.LastDays = Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("MaximunPost").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.MaximunPost = Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("HashTag").Item(0);
            if (tweetElem != null) _tweet.HashTag = tweetElem.InnerText;

            tweetElem = xmlElem.GetElementsByTagName("Mention").Item(0);
            if (tweetElem != null) _tweet.Mention = tweetElem.InnerText;

            tweetElem = xmlElem.GetElementsByTagName("SenderName").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.SenderName = (EnumTwitterUser)Convert.ToInt32(tweetElem.InnerText);

            tweetElem = xmlElem.GetElementsByTagName("DeleteHashTagOnMessage").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.DeleteHashTag = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            tweetElem = xmlElem.GetElementsByTagName("DeleteTagOnMessage").Item(0);
            if (tweetElem != null && VBLikeFunction.IsNumeric(tweetElem.InnerText)) _tweet.DeleteTag = Convert.ToBoolean(Convert.ToInt32(tweetElem.InnerText));

            // Unlike XXmlSettings.Set, there is no base step here, so the result depends only on
            // the two null checks above.
            return true;
        }
    }
    
}

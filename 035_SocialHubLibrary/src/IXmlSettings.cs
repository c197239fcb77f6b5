using System.Xml;

namespace SocialHubLibrary
{
    /// <summary>
    /// Object whose settings are read from and written back to an XML document.
    /// </summary>
    public interface IXmlSettings
    {
        //get XmlElement. sName is element name
        XmlElement Get(XmlDocument xmlDoc, string sName);

        //set XmlElement
        bool Set(XmlElement xmlElem);

        //get or set XmlElement value without loading the file
        object Value { get; set; }
    }
}

using System.Xml;

namespace TelneRel.Interfaces
{
    /// <summary>
    /// XML data save/retrieve behaviors
    /// </summary>
    public interface IXmlSaver
    {
        /// <summary>
        /// Get the <see cref="XmlElement"/> from this instance of object.
        /// </summary>
        XmlElement GetXMLSection(XmlDocument xmlDoc, string SectionName);

        /// <summary>
        /// Set this instance of object from the specified <see cref="XmlElement"/>.
        /// </summary>
        /// <param name="objElement"></param>
        /// <returns>true if success otherwise false</returns>
        bool SetFromXMLElement(XmlElement objElement);
    }
}

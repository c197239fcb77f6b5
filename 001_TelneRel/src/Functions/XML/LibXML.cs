using System.Xml;

namespace TelneRel.Functions.XML
{
    /// <summary>
    /// XML helpers for settings elements of the form &lt;Name&gt;value&lt;/Name&gt;.
    /// </summary>
    public static class LibXML
    {
        /// <summary>
        /// Creates, in the document, an element named sName whose text is sValue (empty for null).
        /// </summary>
        public static XmlNode GetXMLNode(ref XmlDocument xmlDoc, string sName, string sValue)
        {
            XmlElement node = xmlDoc.CreateElement(sName);
            node.InnerText = sValue ?? string.Empty;
            return node;
        }

        /// <summary>
        /// The text of the first child element named sName, or an empty string when there is none.
        /// </summary>
        public static string ReadValue(XmlElement element, string sName)
        {
            if (element == null) return string.Empty;
            XmlNode node = element[sName];
            return node == null ? string.Empty : node.InnerText;
        }
    }
}

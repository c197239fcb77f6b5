/*
 * Converts between XDocument and XmlDocument by reading one through an XmlReader into the other.
 */
using System.Xml;
using System.Xml.Linq;

namespace DJProLibrary.Extensions
{
    public static class DocumentExtensions
    {
        public static XmlDocument ToXmlDocument(this XDocument xDocument)
        {
            var xmlDocument = new XmlDocument();
            using (var xmlReader = xDocument.CreateReader())
            {
                xmlDocument.Load(xmlReader);
            }
            return xmlDocument;
        }

        public static XDocument ToXDocument(this XmlDocument xmlDocument)
        {
            using (var nodeReader = new XmlNodeReader(xmlDocument))
            {
                // Skips the nodes before the root element, such as comments and whitespace, so
                // that loading starts at the content.
                nodeReader.MoveToContent();
                return XDocument.Load(nodeReader);
            }
        }
    }
}

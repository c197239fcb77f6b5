/*
 * Serializes the plugin held in Value to and from XML. Get writes an element with the caller's
 * name, carrying Type, Assembly and Guid attributes and the child nodes Guid, Name, Avatar (Base64
 * image bytes) and Color. Set reads those child nodes back into the same plugin. Value must be
 * assigned, and must implement IPlugin, before either call does anything useful.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Xml;

using TelneRel.Functions.XML;

namespace SocialHubLibrary
{
    /// <summary>
    /// Common Xml interface for plugin based
    /// </summary>
    public abstract class PluginXmlSettings : IXmlSettings
    {
        /// <summary>
        /// Concrete type of value
        /// </summary>
        public virtual object Value { get; set; }

        /// <summary>
        /// Retrieve a set of property attributes
        /// </summary>
        /// <param name="xmlDoc">XmlDoxument in memory unit for append element</param>
        /// <param name="sName">Name of syts</param>
        /// <returns>Xml element or NULL</returns>
        public virtual XmlElement Get(XmlDocument xmlDoc, string sName)
        {
            XmlElement item = null;
            item = xmlDoc.CreateElement(sName);
            // Without a Value, or with one that is not an IPlugin, the element comes back bare,
            // with no attributes or children.
            if (Value == null)
                return item;

            IPlugin plugin = Value as IPlugin;
            if (plugin == null)
                return item;

            XmlAttribute xmlAttr = xmlDoc.CreateAttribute("Type");
            xmlAttr.Value = Value.GetType().ToString();
            item.Attributes.Append(xmlAttr);

            xmlAttr = xmlDoc.CreateAttribute("Assembly");
            // This attribute holds the namespace: a plugin class Ns.Feed writes Type as Ns.Feed
            // and Assembly as Ns.
            xmlAttr.Value = Value.GetType().Namespace;
            item.Attributes.Append(xmlAttr);

            if (plugin.Guid != null)
            {
                xmlAttr = xmlDoc.CreateAttribute("Guid");
                xmlAttr.Value = plugin.Guid.ToString();
                item.Attributes.Append(xmlAttr);
            }

            // The Guid is written both as an attribute and as a child node, and Set reads only the
            // child node.
            if (plugin.Guid != null)
                item.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Guid", plugin.Guid.ToString()));
            item.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Name", plugin.Name));
			if (plugin.Avatar != null)
				item.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Avatar", System.Convert.ToBase64String(AbstractSource.ImageToByteArray(plugin.Avatar))));
			// The signed ARGB integer round-trips through Color.FromArgb in Set; opaque white, for
			// example, is stored as -1.
			item.AppendChild(LibXML.GetXMLNode(ref xmlDoc, "Color", plugin.Color.ToArgb().ToString()));

            plugin = null;

            return item;
        }

        /// <summary>
        /// Get a set of property attributes
        /// </summary>
        /// <param name="xmlElem">Xml element or NULL</param>
        /// <returns></returns>
        public virtual bool Set(XmlElement xmlElem)
        {
            if (xmlElem == null)
                return false;

            if (Value == null)
                return false;

            IPlugin plugin = Value as IPlugin;
            if (plugin == null)
                return false;

            // GetElementsByTagName searches every descendant. A missing node leaves that property
            // unchanged, and Set still returns true.
            XmlNode node = xmlElem.GetElementsByTagName("Guid").Item(0);
            if (node != null)
                plugin.Guid = new TelneRel.NWGuid(node.InnerText);

            node = xmlElem.GetElementsByTagName("Name").Item(0);
            if (node != null)
                plugin.Name = node.InnerText;

            node = xmlElem.GetElementsByTagName("Avatar").Item(0);
			if (node != null)
				plugin.Avatar = AbstractSource.ByteArrayToImage(System.Convert.FromBase64String(node.InnerText));

            node = xmlElem.GetElementsByTagName("Color").Item(0);
            // Color is parsed only when IsNumeric accepts the text; otherwise the plugin keeps its
            // current Color.
            if (node != null)
				if (TelneRel.VBLikeFunction.VBLikeFunction.IsNumeric(node.InnerText))
                  plugin.Color = Color.FromArgb(Convert.ToInt32(node.InnerText));

            plugin = null;
            return true;
        }

    }// -----------------------------------
}

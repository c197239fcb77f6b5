using System;
using System.Globalization;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;
using TelneRel.Functions.XML;

namespace SocialHubLibrary
{
    /// <summary>
    /// The settings object of a plugin: the "&lt;plugin type&gt;XmlSettings" class of the plugin's
    /// assembly when it has one, else PluginPropertiesXmlSettings.
    /// </summary>
    public static class XmlSettingsFactory
    {
        public static IXmlSettings GetSourceSettings(ISource source)
        {
            return GetSettings(source);
        }

        public static IXmlSettings GetTargetSettings(ITarget target)
        {
            return GetSettings(target);
        }

        private static IXmlSettings GetSettings(IPlugin plugin)
        {
            if (plugin == null) return null;
            Type type = plugin.GetType();
            Type settingsType = type.Assembly.GetType(type.FullName + "XmlSettings");
            IXmlSettings settings = null;
            if (settingsType != null && typeof(IXmlSettings).IsAssignableFrom(settingsType) && !settingsType.IsAbstract)
                settings = Activator.CreateInstance(settingsType) as IXmlSettings;
            if (settings == null) settings = new PluginPropertiesXmlSettings();
            settings.Value = plugin;
            return settings;
        }
    }

    /// <summary>
    /// Settings of a plugin that has no settings class of its own: besides what every plugin
    /// keeps, each public read-write property of a plain type (text, number, flag or enum) that is
    /// not marked XmlIgnore, as an element named after it.
    /// </summary>
    public class PluginPropertiesXmlSettings : PluginXmlSettings
    {
        private static readonly string[] _common = { "Guid", "Name", "Avatar", "Color" };

        private static bool IsKept(PropertyInfo p)
        {
            Type t = p.PropertyType;
            return p.CanRead && p.GetSetMethod() != null && p.GetIndexParameters().Length == 0
                && Array.IndexOf(_common, p.Name) < 0 && !Attribute.IsDefined(p, typeof(XmlIgnoreAttribute))
                && (t == typeof(string) || t.IsPrimitive || t.IsEnum || t == typeof(decimal));
        }

        public override XmlElement Get(XmlDocument xmlDoc, string sName)
        {
            XmlElement item = base.Get(xmlDoc, sName);
            if (Value == null) return item;
            foreach (PropertyInfo p in Value.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
                if (IsKept(p))
                    item.AppendChild(LibXML.GetXMLNode(ref xmlDoc, p.Name, Convert.ToString(p.GetValue(Value, null), CultureInfo.InvariantCulture)));
            return item;
        }

        public override bool Set(XmlElement xmlElem)
        {
            if (!base.Set(xmlElem)) return false;
            foreach (PropertyInfo p in Value.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!IsKept(p)) continue;
                XmlElement node = xmlElem[p.Name];
                if (node == null) continue;
                try
                {
                    object value = p.PropertyType.IsEnum
                        ? Enum.Parse(p.PropertyType, node.InnerText)
                        : Convert.ChangeType(node.InnerText, p.PropertyType, CultureInfo.InvariantCulture);
                    p.SetValue(Value, value, null);
                }
                catch (Exception)
                {
                    // A value that no longer fits the property keeps the plugin's own.
                }
            }
            return true;
        }
    }
}

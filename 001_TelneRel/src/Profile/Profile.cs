using System;

namespace TelneRel.Profile
{
    /// <summary>
    /// A named profile file whose values are read by section and entry. The file is read at each
    /// GetValue, so a change made by another program is seen at once.
    /// </summary>
    public abstract class Profile
    {
        /// <summary>The path of the profile file.</summary>
        public string Name { get; set; }

        /// <summary>The entry's value, or null when the file, the section or the entry is missing.</summary>
        public abstract string GetValue(string section, string entry);

        /// <summary>The entry's value, or defaultValue when it is missing.</summary>
        public string GetValue(string section, string entry, string defaultValue)
        {
            return GetValue(section, entry) ?? defaultValue;
        }
    }

    /// <summary>A profile kept in an INI file.</summary>
    public class Ini : Profile
    {
        public override string GetValue(string section, string entry)
        {
            TelneRel.INI.INIFIle file = new TelneRel.INI.INIFIle();
            if (!file.Load(Name)) return null;
            TelneRel.INI.INISection s = file.GetSection(section);
            return s == null ? null : s.GetValue(entry);
        }
    }

    /// <summary>
    /// A profile kept in an XML file:
    /// &lt;profile&gt;&lt;section name="S"&gt;&lt;entry name="E"&gt;value&lt;/entry&gt;&lt;/section&gt;&lt;/profile&gt;.
    /// </summary>
    public class Xml : Profile
    {
        public override string GetValue(string section, string entry)
        {
            if (string.IsNullOrEmpty(Name) || !System.IO.File.Exists(Name)) return null;
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.Load(Name);
            foreach (System.Xml.XmlElement s in doc.DocumentElement.SelectNodes("section"))
            {
                if (!string.Equals(s.GetAttribute("name"), section, StringComparison.OrdinalIgnoreCase)) continue;
                foreach (System.Xml.XmlElement e in s.SelectNodes("entry"))
                    if (string.Equals(e.GetAttribute("name"), entry, StringComparison.OrdinalIgnoreCase)) return e.InnerText;
            }
            return null;
        }
    }

    /// <summary>Arguments of a profile's Changing event.</summary>
    public class ProfileChangingArgs : EventArgs { }

    /// <summary>Arguments of a profile's Changed event.</summary>
    public class ProfileChangedArgs : EventArgs { }
}

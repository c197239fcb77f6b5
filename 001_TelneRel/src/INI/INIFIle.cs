using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using TelneRel.Encodings;

namespace TelneRel.INI
{
    /// <summary>
    /// An INI file: "[SECTION]" lines, then "KEY=value" lines; lines starting with ';' are
    /// comments. Sections and keys compare without case. A missing section or key reads as an
    /// empty string.
    /// </summary>
    public class INIFIle
    {
        private readonly List<INISection> _sections = new List<INISection>();
        private Encoding _encoding = Encoding.UTF8;

        /// <summary>The path of the file that Load reads and SetSection writes.</summary>
        public string File { get; set; }

        /// <summary>Reads File again; false when there is no file to read.</summary>
        public bool Load()
        {
            _sections.Clear();
            if (string.IsNullOrEmpty(File) || !System.IO.File.Exists(File)) return false;
            INISection current = null;
            using (StreamReader reader = EncodingTools.OpenTextFile(File))
            {
                _encoding = reader.CurrentEncoding;
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    line = line.Trim();
                    if (line.Length == 0 || line[0] == ';') continue;
                    if (line[0] == '[' && line.EndsWith("]"))
                    {
                        string name = line.Substring(1, line.Length - 2).Trim();
                        current = GetSection(name);
                        if (current == null)
                        {
                            current = new INISection(name);
                            _sections.Add(current);
                        }
                        continue;
                    }
                    int eq = line.IndexOf('=');
                    if (current == null || eq <= 0) continue;
                    current.SetValue(line.Substring(0, eq).Trim(), line.Substring(eq + 1).Trim());
                }
            }
            return true;
        }

        /// <summary>Names the file and reads it.</summary>
        public bool Load(string fileName)
        {
            File = fileName;
            return Load();
        }

        public string GetValue(string section, string key)
        {
            INISection s = GetSection(section);
            return (s == null ? null : s.GetValue(key)) ?? string.Empty;
        }

        /// <summary>
        /// The value of a numbered key (key followed by index, e.g. "GATE-" and 2 read "GATE-2";
        /// index 0 reads the key as it is), and of that value the comma-separated field at the
        /// given position; an empty string when there is no such key or field.
        /// </summary>
        public string GetValue(string section, string key, int index, int field)
        {
            string value = GetValue(section, index > 0 ? key + index : key);
            string[] fields = value.Split(',');
            return field >= 0 && field < fields.Length ? fields[field].Trim() : string.Empty;
        }

        /// <summary>The section of that name, or null when the file has none.</summary>
        public INISection GetSection(string name)
        {
            foreach (INISection s in _sections)
                if (string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase)) return s;
            return null;
        }

        /// <summary>
        /// Puts the section in place of the one of the same name (at the end when there is none)
        /// and writes the file.
        /// </summary>
        public void SetSection(INISection section)
        {
            int i = _sections.FindIndex(s => string.Equals(s.Name, section.Name, StringComparison.OrdinalIgnoreCase));
            if (i >= 0) _sections[i] = section;
            else _sections.Add(section);
            Save();
        }

        private void Save()
        {
            if (string.IsNullOrEmpty(File)) return;
            StringBuilder sb = new StringBuilder();
            foreach (INISection s in _sections)
            {
                sb.Append('[').Append(s.Name).AppendLine("]");
                foreach (KeyValuePair<string, string> kv in s.Values)
                    sb.Append(kv.Key).Append('=').AppendLine(kv.Value);
                sb.AppendLine();
            }
            System.IO.File.WriteAllText(File, sb.ToString(), _encoding);
        }
    }
}

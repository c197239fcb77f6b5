using System;
using System.Collections.Generic;

namespace TelneRel.INI
{
    /// <summary>
    /// One [section] of an INI file: its keys and values in file order. Names compare without case.
    /// </summary>
    public class INISection
    {
        private readonly List<KeyValuePair<string, string>> _values = new List<KeyValuePair<string, string>>();

        public INISection(string name)
        {
            Name = name ?? string.Empty;
        }

        public string Name { get; }

        internal IList<KeyValuePair<string, string>> Values { get { return _values; } }

        /// <summary>The value of the key, or null when the section has no such key.</summary>
        public string GetValue(string key)
        {
            foreach (KeyValuePair<string, string> kv in _values)
                if (string.Equals(kv.Key, key, StringComparison.OrdinalIgnoreCase)) return kv.Value;
            return null;
        }

        /// <summary>Sets the key's value, adding the key at the end when it is new.</summary>
        public void SetValue(string key, string value)
        {
            for (int i = 0; i < _values.Count; i++)
            {
                if (!string.Equals(_values[i].Key, key, StringComparison.OrdinalIgnoreCase)) continue;
                _values[i] = new KeyValuePair<string, string>(_values[i].Key, value);
                return;
            }
            _values.Add(new KeyValuePair<string, string>(key, value));
        }
    }
}

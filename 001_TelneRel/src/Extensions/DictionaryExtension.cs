/*
 * Helpers for dictionaries: render one as a flat JSON-style string, read values that fall back to
 * the default value instead of throwing, match string-like keys with a chosen comparison, copy
 * entries in bulk, and clone keys and values. AddRange relies on ForEach, defined below, to walk
 * the source entries.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace TelneRel.Extensions
{
    public static class DictionaryExtension
    {
        /// <summary>
        /// Transforms a Dictionary in a JSON formated string
        /// </summary>
        public static string ToStringJSON<TKey, TValue>(this IDictionary<TKey, TValue> dict)
        {
            if (dict == null) return null;
            StringBuilder sb = new StringBuilder();
            sb.Append("{");

            try
            {
                foreach (KeyValuePair<TKey, TValue> item in dict)
                {
                    // Keys and values are written through their ToString form, each pair followed
                    // by ", ".
                    sb.Append(string.Format("\"{0}\": \"{1}\", ", item.Key, item.Value));
                }
            }
            catch (Exception)
            {
            }

            // This strips the trailing ", ", so {a=1} goes from {"a": "1", to {"a": "1"; an empty
            // dictionary leaves only "{", which is too short to trim, and the result is "{}".
            if (sb.Length > 2)
                sb.Remove(sb.Length - 2, 2);
            sb.Append("}");

            return sb.ToString().Trim();
        }

        public static TValue GetValue<TKey, TValue>(this IDictionary<TKey, TValue> dict, TKey key)
        {
            TValue result = default(TValue);

            if (dict == null) return result;
            // A default key such as null, or 0 for int keys, returns the default value without any
            // lookup.
            if (object.Equals(key, default(TKey))) return result; 

            try
            {
                dict.TryGetValue(key, out result);
            }
            catch (Exception)
            {
            }

            return result;
        }

        /// <summary>
        /// Exclusivo para classes string
        /// </summary>
        public static TValue GetValue<TKey, TValue>(this IDictionary<TKey, TValue> dict, TKey key, StringComparison comparisonType)
        {
            TValue result = default(TValue);

            if (dict == null) return result;
            if (object.Equals(key, default(TKey))) return result;

            try
            {
                // With no match, FirstOrDefault yields a default pair whose Value is
                // default(TValue); if several keys match, the first in enumeration order wins.
                result = dict.Where(x => string.Equals(x.Key.ToString(), key.ToString(), comparisonType)).FirstOrDefault().Value;
            }
            catch (Exception)
            {
            }

            return result;
        }

        public static void AddRange<TKey, TValue>(this Dictionary<TKey, TValue> dic, Dictionary<TKey, TValue> dicToAdd)
        {
            // Add throws on a duplicate key, and pairs added before it stay in the target.
            dicToAdd.ForEach(x => dic.Add(x.Key, x.Value));
        }

        public static void ForEach<T>(this IEnumerable<T> source, Action<T> action)
        {
            foreach (T element in source)
                action(element);
        }

        public static IDictionary<TKey, TValue> Clone<TKey, TValue>(this IDictionary<TKey, TValue> dictionaryToClone)
            where TKey : ICloneable
            where TValue : ICloneable
        {
            if (dictionaryToClone == null) return null;

            // The copy is built with the runtime type's parameterless constructor, so a custom
            // comparer on the source is not carried over.
            IDictionary<TKey, TValue> clonedDict = (IDictionary<TKey, TValue>)Activator.CreateInstance(dictionaryToClone.GetType());
            foreach (KeyValuePair<TKey, TValue> kvp in dictionaryToClone)
            {
                clonedDict.Add((TKey)kvp.Key.Clone(), (TValue)kvp.Value.Clone());
            }
            return clonedDict;
        }
    }
}

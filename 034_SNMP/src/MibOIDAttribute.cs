/*
 * Declares three SNMP MIB attributes that tag members with an access mode, a data type or an OID
 * string. GetMibOIDProps reflects over a type's public instance properties and asks
 * GetMibOIDAttribute for each one's OID. It builds a lookup from OID to property, skipping
 * properties with no usable OID.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

public class MibAccessAttribute : Attribute
    {
        public SNMP_ACCESS Access { get; set; }

        public MibAccessAttribute(SNMP_ACCESS eAccess)
        {
            this.Access = eAccess;
        }
    }

    public class MibTypeAttribute : Attribute
    {
        public SNMP_TYPE Type { get; set; }

        public MibTypeAttribute(SNMP_TYPE eType)
        {
            this.Type = eType;
        }
    }

    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    public class MibOIDAttribute : Attribute
    {
        public string OID { get; set; }
        public bool IsPartial { get; set; }

        public MibOIDAttribute(string sOID, bool isPartial)
        {
            this.OID = sOID;
            this.IsPartial = isPartial;
        }

        public MibOIDAttribute(string sOID)
            : this(sOID, false)
        {
        }

        /// <summary>
        /// A null type returns an empty dictionary. When two properties share an OID, the first one
        /// met keeps the key and later ones are dropped.
        /// </summary>
        public static Dictionary<string, PropertyInfo> GetMibOIDProps(Type node)
        {
            Dictionary<string, PropertyInfo> dicProps = new Dictionary<string, PropertyInfo>();
            if (node == null) return dicProps;

            var props = node.GetProperties(BindingFlags.Instance | BindingFlags.Public);
            if (props == null) return dicProps;

            foreach (var prop in props)
            {
                var sOID = GetMibOIDAttribute(prop);
                if (string.IsNullOrEmpty(sOID))
                {
                    continue;
                }
                else if (dicProps.ContainsKey(sOID))
                {
                    continue;
                }

                dicProps.Add(sOID, prop);
            }

            return dicProps;
        }

        private static string GetMibOIDAttribute(PropertyInfo prop)
        {
            string retval = string.Empty;

            var attrs = prop.GetCustomAttributes(typeof(MibOIDAttribute), false) as MibOIDAttribute[];

            // Exactly one attribute is required. A property with several OID attributes, which
            // AllowMultiple permits, returns an empty string just like an untagged one, so
            // GetMibOIDProps skips it.
            if (attrs == null || attrs.Length != 1) return retval;
            
            var attr = attrs[0];
            attrs = null;

            retval = attr.OID;
            attr = null;
            return retval;
        }
    }

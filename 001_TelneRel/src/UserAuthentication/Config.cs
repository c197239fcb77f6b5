/*
 * Holds the settings that are serialized to XML: the list of accounts plus LDAP connection values.
 * The constructor starts every field non-empty so a new or partly filled file still yields usable
 * values.
 */
namespace UserAuthentication
{
    using System;
    using System.Collections.Generic;

    [Serializable]
    public class Config
    {
        public Config()
        {
            this.AuthEntries = new List<AuthenticationEntry>();
            this.LDAPServer = string.Empty;
            this.LDAPUser = string.Empty;
            this.LDAPPass = string.Empty;
        }

        /// <summary>
        /// Makes a copy whose AuthEntries list holds clones of each entry, not the same objects.
        /// Editing an account in the copy therefore leaves the original Config's entries untouched.
        /// </summary>
        public Config Clone()
        {
            Config config = new Config();
            config.Enabled = this.Enabled;
            foreach (AuthenticationEntry entry in this.AuthEntries)
            {
                config.AuthEntries.Add(entry.Clone());
            }
            config.LDAPServer = this.LDAPServer;
            config.LDAPUser = this.LDAPUser;
            config.LDAPPass = this.LDAPPass;
            return config;
        }

        public bool Enabled { get; set; }

        public List<AuthenticationEntry> AuthEntries { get; set; }

        public string LDAPServer { get; set; }

        public string LDAPUser { get; set; }

        public string LDAPPass { get; set; }
    }
}

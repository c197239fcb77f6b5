/*
 * Holds one user account record that is stored in the settings file, kept apart from the code that
 * checks passwords.
 */
namespace UserAuthentication
{
    using TelneRel;
    using System;

    [Serializable]
    public class AuthenticationEntry : IComparable
    {
        public AuthenticationEntry()
        {
            // A fresh value from NWGuid gives every new entry its own GUID. Clone copies that GUID
            // rather than making a new one, so a clone still refers to the same account.
            this.GUID = new NWGuid().Value;
            this.Username = string.Empty;
            this.PasswordEncrypted = string.Empty;
            this.Enabled = true;
        }

        public AuthenticationEntry Clone()
        {
            return new AuthenticationEntry()
            {
                GUID = this.GUID,
                Username = this.Username,
                PasswordEncrypted = this.PasswordEncrypted,
                Admin = this.Admin,
                LDAP = this.LDAP,
                Enabled = this.Enabled
            };
        }

        /// <summary>
        /// Orders entries by Username so that lists can be sorted. An object that is not an
        /// AuthenticationEntry compares as equal (0) instead of throwing.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (!(obj is AuthenticationEntry))
            {
                return 0;
            }
            return this.Username.CompareTo((obj as AuthenticationEntry).Username);
        }

        public string GUID { get; set; }

        public bool Admin { get; set; }

        public bool LDAP { get; set; }

        public bool Enabled { get; set; }

        public string Username { get; set; }

        public string PasswordEncrypted { get; set; }
    }
}

/*
 * Wraps a directory entry as a user record holding its account name and, when present, its mail
 * address; an empty account name marks the record as unusable.
 */
using System.DirectoryServices;

namespace GalvoRo.ActiveDirectory
{
    public class ADUser
    {
        private string _username = string.Empty;
        private string _email = string.Empty;

        public string Username { get => _username; set => _username = value; }
        public string Email { get => _email; set => _email = value; }

        /// <summary>
        /// A null entry leaves both fields empty. The mail attribute is read only after a
        /// case-sensitive scan of the property names finds "mail".
        /// </summary>
        public ADUser(DirectoryEntry de)
        {
            _username = string.Empty;
            _email = string.Empty;

            if (de == null) return;
            bool hasMail = false;

            foreach (string sName in de.Properties.PropertyNames)
            {
                if (string.Compare(sName, "mail") == 0)
                {
                    hasMail = true;
                    break;
                }
            }

            _username = de.Properties["sAMAccountName"].Value.ToString();
            if (hasMail)
                _email = de.Properties["mail"].Value.ToString();
        }

        public bool IsNull()
        {
            return(string.IsNullOrEmpty(_username));
        }
    }
}

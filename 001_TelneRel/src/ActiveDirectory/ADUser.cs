/*
 * Builds a username and email pair from one directory entry. sAMAccountName becomes the username,
 * and mail is read only when that property name is present. A null entry leaves both empty, which
 * IsNull reports as true.
 */
using System.DirectoryServices;

namespace TelneRel.ActiveDirectory
{
    public class ADUser
    {
        public string Username
        {
            get { return _username; }
            set { _username = value; }
        }

        public string Email
        {
            get { return _email; }
            set { _email = value; }
        }

        private string _username = string.Empty;
        private string _email = string.Empty;

        public ADUser(DirectoryEntry de)
        {
            _username = string.Empty;
            _email = string.Empty;

            if (de == null)
                return;

            // any email?
            bool bHasEmail = false;
            foreach(string pn in de.Properties.PropertyNames)
            {
                // The comparison is case-sensitive, so only a property name spelled exactly mail
                // sets the flag.
                if( string.Compare(pn, "mail") == 0 )
                {
                    bHasEmail = true;
                    break;
                }
            }

            // This read has no presence check, so an entry lacking sAMAccountName throws here
            // instead of yielding an empty username.
            _username = de.Properties["sAMAccountName"].Value.ToString();
            if (bHasEmail)
                _email = de.Properties["mail"].Value.ToString();
        }

        public bool IsNull()
        {
            return string.IsNullOrEmpty(_username);
        }
    }
}

/*
 * Keeps one shared list of user accounts and decides how each login is checked. Instance builds
 * the single manager on first use. Its constructor works out the settings path and loads the
 * account list from an encrypted XML file into Configuration. Lookups go through GetAuthEntry, and
 * Login passes the entry it finds to either the LDAP or the Local validator, chosen by the entry's
 * LDAP flag. On success it records that entry in LoggedUser. Changes to Configuration reach the
 * file only when SaveSettings runs, which serializes, encrypts and overwrites it.
 */
namespace UserAuthentication
{
    using TelneRel.Functions.File;
    using TelneRel.Logger;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Linq;
    using System.Xml.Serialization;

    public class AuthenticationManager
    {
        private static AuthenticationManager _instance;
        private string settingsFilePath;

        private AuthenticationManager()
        {
            // Configuration is set to an empty Config before loading. If the file is missing or
            // cannot be read, the manager then starts with no accounts instead of a null
            // Configuration.
            this.Configuration = new Config();
            this.LDAP = new LDAPAuthentication();
            this.Local = new LocalAuthentication();
            string path = Path.Combine(LibFile.GetApplicationPath("Authentication Manager"), Path.GetFileNameWithoutExtension(AppDomain.CurrentDomain.FriendlyName));
            // Any error from creating the folder is swallowed here. The later read or write then
            // fails, and that failure is logged by the load or save method.
            if (!Directory.Exists(path))
            {
                try
                {
                    Directory.CreateDirectory(path);
                }
                catch
                {
                }
            }
            this.settingsFilePath = Path.Combine(path, "settings.xml");
            this.LoadSettings();
            this.LDAP = new LDAPAuthentication();
            this.Local = new LocalAuthentication();
            this.LoggedUser = null;
        }

        public void AddLocalUser(string username, string password)
        {
            if (this.Configuration != null)
            {
                if (string.IsNullOrEmpty(username) || string.IsNullOrEmpty(password))
                {
                    throw new Exception("Username or password cannot be empty");
                }
                // string.Compare with no options is case-sensitive, so "Bob" and "bob" count as
                // different usernames and both can exist.
                AuthenticationEntry entry = (from a in this.Configuration.AuthEntries where string.Compare(a.Username, username) == 0 select a).FirstOrDefault<AuthenticationEntry>();
                if (entry != null)
                {
                    throw new Exception("Username already exists");
                }
                // The other fields keep their constructor defaults: a new GUID, Enabled true and
                // Admin false.
                entry = new AuthenticationEntry
                {
                    Username = username,
                    PasswordEncrypted = this.Local.EncryptPassword(password),
                    LDAP = false
                };
                // The entry is added to the in-memory list before saving. If the save fails, the
                // exception is thrown but the entry stays in Configuration.
                this.Configuration.AuthEntries.Add(entry);
                if (!this.SaveSettings())
                {
                    throw new Exception("Unable to save settings");
                }
            }
        }

        /// <summary>
        /// Returns true only for an LDAP account on a computer that is not joined to a domain.
        /// Unknown or disabled usernames throw, because the lookup goes through GetAuthEntry.
        /// </summary>
        public bool DomainNameRequired(string username)
        {
            AuthenticationEntry authEntry = this.GetAuthEntry(username);
            if (!authEntry.LDAP)
            {
                return false;
            }
            if (this.LDAP.ComputerJoinedDomain)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Returns null only when Configuration is null. Otherwise it either returns an enabled
        /// entry with exactly that username or throws, so callers never have to handle a disabled
        /// match.
        /// </summary>
        private AuthenticationEntry GetAuthEntry(string username)
        {
            if (this.Configuration == null)
            {
                return null;
            }
            if (string.IsNullOrEmpty(username))
            {
                throw new Exception("Username cannot be empty");
            }
            AuthenticationEntry entry = (from a in this.Configuration.AuthEntries where string.Compare(a.Username, username) == 0 select a).FirstOrDefault<AuthenticationEntry>();
            if (entry == null)
            {
                throw new Exception("Username not found");
            }
            if (!entry.Enabled)
            {
                throw new Exception("Username disabled");
            }
            return entry;
        }

        public void ImportUserGroups(List<string> groups)
        {
            if (this.Configuration != null)
            {
                // Each name returned for the groups becomes an LDAP entry with no stored password,
                // unless that exact username already exists. Nothing is saved here; SaveSettings
                // must be called to keep the imports.
                List<string> list = this.LDAP.GetUserNamesList(groups);
                if (list != null)
                {
                    foreach (string str in list)
                    {
                        AuthenticationEntry local = (from a in this.Configuration.AuthEntries where string.Compare(a.Username, str) == 0 select a).FirstOrDefault<AuthenticationEntry>();
                        if (local == null)
                        {
                            local = new AuthenticationEntry
                            {
                                LDAP = true,
                                Username = str
                            };
                            this.Configuration.AuthEntries.Add(local);
                        }
                    }
                }
            }
        }

        private bool LoadSettings()
        {
            return this.LoadSettingsXml();
        }

        private bool LoadSettingsXml()
        {
            XmlSerializer serializer = new XmlSerializer(typeof(Config));
            try
            {
                string encString = File.ReadAllText(this.settingsFilePath);
                // The same passphrase text is given to StringCipher.Decrypt here and to Encrypt in
                // SaveSettingsXml. The two must match, or the file cannot be read back.
                string xmlString = StringCipher.Decrypt(encString, "Authentication Manager");
                StringReader textReader = new StringReader(xmlString);
                this.Configuration = (Config) serializer.Deserialize(textReader);
                textReader.Close();
            }
            catch (Exception ex)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error reading settings file: " + ex.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// The empty-password check runs before the lookup, so an empty password is reported even
        /// for an unknown username. Any failure throws and leaves LoggedUser unchanged.
        /// </summary>
        public void Login(string username, string password)
        {
            if (string.IsNullOrEmpty(password))
            {
                throw new Exception("Password cannot be empty");
            }
            AuthenticationEntry authEntry = this.GetAuthEntry(username);
            // The entry's LDAP flag picks the validator: LDAP entries are checked against the
            // domain and all others against the locally encrypted password.
            IAuthentication lDAP = authEntry.LDAP ? ((IAuthentication) this.LDAP) : ((IAuthentication) this.Local);
            if (!lDAP.ValidateUser(authEntry, password))
            {
                throw new Exception("Authentication failed");
            }
            this.LoggedUser = authEntry;
        }

        public void Logout()
        {
            this.LoggedUser = null;
        }

        public bool SaveSettings()
        {
            return this.SaveSettingsXml();
        }

        private bool SaveSettingsXml()
        {
            if (this.Configuration == null)
            {
                return false;
            }
            XmlSerializer serializer = new XmlSerializer(typeof(Config));
            try
            {
                // The whole Config is serialized to a string first and then encrypted, so the file
                // never holds plain XML. WriteAllText replaces the previous contents.
                using (StringWriter sw = new StringWriter())
                {
                    serializer.Serialize(sw, this.Configuration);
                    string encString = StringCipher.Encrypt(sw.ToString(), "Authentication Manager");
                    File.WriteAllText(this.settingsFilePath, encString);
                }
            }
            catch (Exception ex)
            {
                LoggerFactory.Instance.AddLog(ENUM_LogType.ERROR, "Error saving settings file: " + ex.Message);
                return false;
            }
            return true;
        }

        public void SetDomainName(string domainName)
        {
            if (this.LDAP != null)
            {
                this.LDAP.SetDomainName(domainName);
            }
        }

        public static AuthenticationManager Instance
        {
            get
            {
                // The manager is created lazily on first access, which also triggers the first
                // settings load.
                if (_instance == null)
                {
                    _instance = new AuthenticationManager();
                }
                return _instance;
            }
        }

        public Config Configuration { get; set; }

        public IDomainAuthentication LDAP { get; private set; }

        public ILocalAuthentication Local { get; private set; }

        public AuthenticationEntry LoggedUser { get; private set; }
    }
}

// Stands in for the framework's System.DirectoryServices.Protocols, whose LdapConnection.Bind Mono does not
// implement (it throws NotImplementedException): the members TelneRel's LDAPAuthentication calls. The
// directory is an LDAP server reached through the Novell.Directory.Ldap client that Mono ships (Debian's slapd
// in the tests). A bind is a simple bind of the account's entry, found by its uid under the server's naming
// context, with the password given: the server accepts or refuses it. A server is "host" or "host:port"; where
// the code names the user's own domain (Environment.UserDomainName) or none, it is the appSettings key
// "DirectoryServices.Server".
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Net;
using Ldap = Novell.Directory.Ldap;

namespace System.DirectoryServices.Protocols
{
    public enum AuthType
    {
        Negotiate = 2
    }

    public class LdapException : Exception
    {
        public LdapException(string message, Exception inner) : base(message, inner) { }
    }

    public class LdapDirectoryIdentifier
    {
        /// <summary>The server of the user's own domain: appSettings "DirectoryServices.Server".</summary>
        public static string DomainServer = ConfigurationManager.AppSettings["DirectoryServices.Server"];

        private readonly string server;

        public LdapDirectoryIdentifier(string server, bool fullyQualifiedDnsHostName, bool connectionless)
        {
            this.server = string.IsNullOrEmpty(server) || string.Equals(server, Environment.UserDomainName, StringComparison.OrdinalIgnoreCase) ? DomainServer : server;
        }

        /// <summary>A connection to the server, anonymous when no account is given, else bound as the account (a uid, DOMAIN\uid or a DN).</summary>
        internal Ldap.LdapConnection Open(string user, string password)
        {
            Ldap.LdapConnection connection = new Ldap.LdapConnection();
            try
            {
                if (string.IsNullOrEmpty(server)) throw new Ldap.LdapException("No directory server is set", Ldap.LdapException.CONNECT_ERROR, null);
                int colon = server.LastIndexOf(':');
                connection.Connect(colon < 0 ? server : server.Substring(0, colon), colon < 0 ? 389 : int.Parse(server.Substring(colon + 1)));
                if (user != null)
                {
                    user = user.Substring(user.IndexOf('\\') + 1);
                    string dn = user.Length == 0 || user.Contains("=") ? user
                        : Search(connection, "(uid=" + Escape(user) + ")").Select(e => e.DN).FirstOrDefault() ?? "uid=" + user + "," + NamingContext(connection);
                    // The client would send an account with no password as an anonymous bind; the server refuses
                    // such an unauthenticated bind of a named account, and so does this.
                    if (dn.Length > 0 && string.IsNullOrEmpty(password))
                        throw new Ldap.LdapException("Unwilling To Perform", Ldap.LdapException.UNWILLING_TO_PERFORM, "unauthenticated bind (DN with no password) disallowed");
                    connection.Bind(Ldap.LdapConnection.Ldap_V3, dn, password);
                }
                return connection;
            }
            catch (Ldap.LdapException ex)
            {
                if (connection.Connected) connection.Disconnect();
                throw new LdapException(ex.Message, ex);
            }
        }

        private static string NamingContext(Ldap.LdapConnection connection)
        {
            return connection.Read(string.Empty, new[] { "namingContexts" }).getAttribute("namingContexts").StringValue;
        }

        /// <summary>The entries under the server's naming context that match the filter.</summary>
        internal static List<Ldap.LdapEntry> Search(Ldap.LdapConnection connection, string filter)
        {
            List<Ldap.LdapEntry> entries = new List<Ldap.LdapEntry>();
            Ldap.LdapSearchResults results = connection.Search(NamingContext(connection), Ldap.LdapConnection.SCOPE_SUB, filter, null, false);
            while (results.hasMore()) entries.Add(results.next());
            return entries;
        }

        /// <summary>A value as a filter takes it: *, (, ), \ and NUL escaped.</summary>
        internal static string Escape(string value)
        {
            return string.Concat(value.Select(c => "*()\\\0".IndexOf(c) >= 0 ? "\\" + ((int)c).ToString("x2") : c.ToString()));
        }
    }

    public class LdapConnection
    {
        private readonly LdapDirectoryIdentifier identifier;

        public LdapConnection(LdapDirectoryIdentifier identifier)
        {
            this.identifier = identifier;
        }

        public NetworkCredential Credential { get; set; }

        public AuthType AuthType { get; set; }

        /// <summary>Binds as the account; the server's refusal (a wrong password, say) is an LdapException.</summary>
        public void Bind(NetworkCredential newCredential)
        {
            identifier.Open(newCredential.UserName, newCredential.Password).Disconnect();
        }
    }
}

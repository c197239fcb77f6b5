// Stands in for the framework's System.DirectoryServices.AccountManagement, which Mono lacks: the members
// TelneRel's LDAPAuthentication calls. A domain context is an LDAP server (Debian's slapd in the tests), reached
// through the System.DirectoryServices.Protocols stand-in, anonymously or bound as the account given; its groups
// are its entries of class groupOfNames, named by their cn, and a member's account name is its uid.
using System.Collections;
using System.Collections.Generic;
using System.DirectoryServices.Protocols;
using System.Linq;
using Ldap = Novell.Directory.Ldap;

namespace System.DirectoryServices.AccountManagement
{
    public enum ContextType
    {
        Domain = 1
    }

    public class PrincipalContext
    {
        private readonly LdapDirectoryIdentifier server;
        private readonly string userName, password;

        public PrincipalContext(ContextType contextType) : this(contextType, null, null, null) { }

        /// <summary>The domain's server (name; the user's own domain where none is named); fails, as on Windows, when it can't be reached or refuses the account.</summary>
        public PrincipalContext(ContextType contextType, string name, string userName, string password)
        {
            server = new LdapDirectoryIdentifier(name, false, false);
            this.userName = userName;
            this.password = password;
            Open().Disconnect();
        }

        internal Ldap.LdapConnection Open()
        {
            return server.Open(userName, password);
        }

        /// <summary>The groups that match the filter, or, given a group's DN, its members.</summary>
        internal List<T> Find<T>(string filter, string groupDN, Func<T> create) where T : Principal
        {
            Ldap.LdapConnection connection = Open();
            try
            {
                IEnumerable<Ldap.LdapEntry> entries = groupDN == null ? LdapDirectoryIdentifier.Search(connection, filter)
                    : (connection.Read(groupDN, new[] { "member" }).getAttribute("member")?.StringValueArray ?? new string[0]).Select(dn => connection.Read(dn));
                return entries.Select(e =>
                {
                    T principal = create();
                    principal.Context = this;
                    principal.DistinguishedName = e.DN;
                    principal.Name = e.getAttribute("cn")?.StringValue;
                    principal.SamAccountName = e.getAttribute("uid")?.StringValue;
                    return principal;
                }).ToList();
            }
            finally
            {
                connection.Disconnect();
            }
        }
    }

    public class Principal
    {
        internal PrincipalContext Context;
        internal string DistinguishedName;

        public string Name { get; internal set; }

        public string SamAccountName { get; internal set; }
    }

    public class GroupPrincipal : Principal
    {
        internal const string Filter = "(objectClass=groupOfNames)";

        internal GroupPrincipal() { }

        /// <summary>A query filter: every group of the context.</summary>
        public GroupPrincipal(PrincipalContext context)
        {
            Context = context;
        }

        /// <summary>The group of that name; null when there is none.</summary>
        public static GroupPrincipal FindByIdentity(PrincipalContext context, string identityValue)
        {
            return context.Find("(&" + Filter + "(cn=" + LdapDirectoryIdentifier.Escape(identityValue) + "))", null, () => new GroupPrincipal()).FirstOrDefault();
        }

        public PrincipalSearchResult<Principal> GetMembers()
        {
            return new PrincipalSearchResult<Principal>(Context.Find(null, DistinguishedName, () => new Principal()));
        }
    }

    public class PrincipalSearcher
    {
        private readonly Principal queryFilter;

        public PrincipalSearcher(Principal queryFilter)
        {
            this.queryFilter = queryFilter;
        }

        /// <summary>The principals that match the query filter: for a group filter, the context's groups.</summary>
        public PrincipalSearchResult<Principal> FindAll()
        {
            return new PrincipalSearchResult<Principal>(queryFilter.Context.Find<Principal>(GroupPrincipal.Filter, null, () => new GroupPrincipal()));
        }
    }

    public class PrincipalSearchResult<T> : IEnumerable<T>
    {
        private readonly IEnumerable<T> principals;

        internal PrincipalSearchResult(IEnumerable<T> principals)
        {
            this.principals = principals;
        }

        public IEnumerator<T> GetEnumerator() { return principals.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}

using System;
using System.Collections.Generic;
using System.DirectoryServices.Protocols;
using System.Linq;
using BackEnd.Tests.Servers;
using TelneRel.Authentication.Interop;
using UserAuthentication;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    public class AuthenticationManagerTests
    {
        [Fact]
        public void LocalUsersAreSavedAndSignInOnlyWithTheirPassword()
        {
            string name = "user" + Guid.NewGuid().ToString("N").Substring(0, 8);
            AuthenticationManager.Instance.AddLocalUser(name, "s3cret");
            Assert.Equal("Username already exists", Assert.Throws<Exception>(() => AuthenticationManager.Instance.AddLocalUser(name, "other")).Message);

            // A new manager reads the users back from the encrypted settings file.
            AuthenticationManager loaded = (AuthenticationManager)Activator.CreateInstance(typeof(AuthenticationManager), true);
            Assert.Contains(loaded.Configuration.AuthEntries, e => e.Username == name && !e.LDAP);

            loaded.Login(name, "s3cret");
            Assert.Equal(name, loaded.LoggedUser.Username);
            loaded.Logout();
            Assert.Equal("Authentication failed", Assert.Throws<Exception>(() => loaded.Login(name, "wrong")).Message);
            Assert.Equal("Username not found", Assert.Throws<Exception>(() => loaded.Login("nobody" + name, "s3cret")).Message);
            Assert.Null(loaded.LoggedUser);
        }

        [Fact]
        public void DirectoryGroupsAreListedAGroupsMembersImportedAndSignedInByTheServer()
        {
            using (Slapd directory = new Slapd())
            {
                string server = "127.0.0.1:" + directory.Port;
                // The user's own domain, which the code names where it names no server.
                LdapDirectoryIdentifier.DomainServer = server;
                AuthenticationManager manager = (AuthenticationManager)Activator.CreateInstance(typeof(AuthenticationManager), true);
                Assert.Equal(new[] { "Editors", "Speakers" }, manager.LDAP.GetUserGroupsList());

                manager.ImportUserGroups(new List<string> { "Editors" });
                Assert.Equal(new[] { "ann", "bob" }, manager.Configuration.AuthEntries.Where(e => e.LDAP).Select(e => e.Username));

                // Not joined to a domain, the sign-in asks for the server.
                Assert.True(manager.DomainNameRequired("ann"));
                manager.SetDomainName(server);
                manager.Login("ann", "annpass");
                Assert.Equal("ann", manager.LoggedUser.Username);
                Assert.Equal("Authentication failed", Assert.Throws<Exception>(() => manager.Login("bob", "annpass")).Message);
                Assert.True(new LDAPInterop().ValidateLDAPUser("dee", "deepass"));

                // With an address and an account, which the server refuses with a wrong password.
                Assert.Equal(new[] { "Editors", "Speakers" }, manager.LDAP.GetUserGroupsList(server, "bob", "bobpass"));
                Assert.Null(manager.LDAP.GetUserGroupsList(server, "bob", "wrong"));
            }
        }
    }
}

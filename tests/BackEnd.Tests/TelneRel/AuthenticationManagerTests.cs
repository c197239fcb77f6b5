using System;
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
    }
}

/*
 * Queries a Windows domain for group and user names and checks passwords with an LDAP bind. The
 * credentialed GetUserGroupsList overload stores a DomainCredentials object that later
 * GetUserNamesList calls reuse. The parameterless overload clears it, so those calls fall back to
 * the current domain identity. SetDomainName supplies the domain for
 * ValidateUser(AuthenticationEntry, string). Failures come back as null, a partial list or false;
 * only non-LDAP exceptions during validation reach the caller.
 */
using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.DirectoryServices.AccountManagement;
using System.DirectoryServices.ActiveDirectory;
using System.DirectoryServices.Protocols;
using System.Net;
using System.Security.Principal;

namespace UserAuthentication
{
	public class LDAPAuthentication : IDomainAuthentication
	{
        /// <summary>
        /// Shared across calls; null means the process's own domain identity is used.
        /// </summary>
        private DomainCredentials credentials;
        private string domainName = null;

		public List<string> GetUserGroupsList()
        {
            // Clearing credentials also makes later GetUserNamesList calls use the current
            // identity. Returns null when the context constructor throws.
            credentials = null; //no creds here. Lets just test the current domain credentials
            PrincipalContext ctx = null;

            try
            {
                ctx = new PrincipalContext(ContextType.Domain);
            }
            catch (Exception)
            {
                return null;
            }

            return GetUserGroupsList(ctx);
        }// end GetUserGroupsList

		/// <summary>
		/// Get the list of Groups
		/// </summary>
		/// <param name="domainName">name of the Windows Domain</param>
		/// <param name="username">Name of the domain account having access to AD</param>
		/// <param name="password">Password of the domain account</param>
		/// <returns>List of Groups if any</returns>
        public List<string> GetUserGroupsList(string domainName, string username, string password)
        {
            PrincipalContext ctx = null;
            // Stored before the context is built, so the credentials stay in effect for later
            // GetUserNamesList calls even when this returns null. Address is passed as the context
            // name.
            credentials = new DomainCredentials(domainName, username, password);

            try
            {
                ctx = new PrincipalContext(ContextType.Domain, credentials.Address, credentials.Username, credentials.Password);
            }
            catch
            {
                return null;
            }

            return GetUserGroupsList(ctx);
        }

		public List<string> GetUserNamesList()
		{
			try
			{
				DirectoryEntry directoryEntry = null;
				// Builds a WinNT provider path for the current user's domain, or for
				// credentials.Address with the stored user and password. Only errors raised here
				// return null; errors during enumeration give a partial list from the helper.
				if (credentials == null)
					directoryEntry = new DirectoryEntry("WinNT://" + Environment.UserDomainName);
				else
					directoryEntry = new DirectoryEntry("WinNT://" + credentials.Address, credentials.Username, credentials.Password);
				return GetUserNamesList(directoryEntry);
			}
			catch (Exception e)
			{
				Console.WriteLine("Network error occured.");
				return null;
			}
		}

		/// <summary>
		/// Get the list of users having above groups
		/// </summary>
		/// <param name="groupNames">List of group names</param>
		/// <returns></returns>
		public List<string> GetUserNamesList(List<string> groupNames)
		{
            List<string> userLists = new List<string>();

			// Null input gives an empty list, not null.
			if (groupNames == null)
				return userLists;

			try
            {
                PrincipalContext ctx = null;

                if (credentials == null)
                    ctx = new PrincipalContext(ContextType.Domain);
                else
                    ctx = new PrincipalContext(ContextType.Domain, credentials.Address, credentials.Username, credentials.Password);

                //loop thru every group
                foreach (string groupName in groupNames)
				{
                    // Groups that are not found are skipped. GetMembers() yields direct members
                    // only, and every member principal adds its SamAccountName, so a user in two
                    // listed groups appears twice.
                    GroupPrincipal grp = GroupPrincipal.FindByIdentity(ctx, groupName);

                    if (grp != null)
                    {
                        //loop thru every user
                        foreach (Principal p in grp.GetMembers())
                        {
                            userLists.Add(p.SamAccountName);
                        }
                    }
                }
			}
			catch (Exception e)
			{
				Console.WriteLine("Network error occured.");
			}

			// After an exception, the names gathered so far are still sorted and returned.
			userLists.Sort();
			return userLists;
		}

		/// <summary>
		/// Validate login-info for AD User
		/// </summary>
		/// <param name="authEntry"></param>
		/// <param name="inputPassword"></param>
		/// <returns></returns>
		public bool ValidateUser(AuthenticationEntry authEntry, string inputPassword)
		{
			return ValidateUser(authEntry.Username, inputPassword, this.domainName);
		}


		/// <summary>
		/// A user counts as valid exactly when Bind with Negotiate authentication succeeds.
		/// LdapException maps to false, while any other exception reaches the caller. A null or
		/// empty domainName falls back to Environment.UserDomainName, which serves both as the
		/// server name and as the credential domain.
		/// </summary>
		public bool ValidateUser(string username, string inputPassword, string domainName)
		{
			if (string.IsNullOrEmpty(domainName))
				domainName = Environment.UserDomainName;

			bool valid;

			try
			{
				LdapDirectoryIdentifier ldi = new LdapDirectoryIdentifier(domainName, false, false);
				NetworkCredential nc = new NetworkCredential(username, inputPassword, domainName);
				LdapConnection lc = new LdapConnection(ldi);
				lc.Credential = nc;
				lc.AuthType = AuthType.Negotiate;
				lc.Bind(nc);

				valid = true;
			}
			catch (LdapException)
			{
				valid = false;
			}

			return valid;

		}

		public void SetDomainName(string domainName)
		{
			this.domainName = domainName;
		}

		public bool ComputerJoinedDomain
		{
			get
			{
				Domain _domain = null;

				try
				{
					// GetComputerDomain throws when the machine is not joined or the domain cannot
					// be reached, and any exception here reads as false.
					_domain = Domain.GetComputerDomain();
				}
				catch
				{
					return false;
				}

				if (_domain == null)
					return false;
				else
					return true;
			}
		}//ComputerJoinedDomain


        /// <summary>
        /// An empty GroupPrincipal works as a query-by-example filter, so FindAll returns every
        /// group in ctx. Names are sorted, and after an error the names collected so far are
        /// returned.
        /// </summary>
        private List<string> GetUserGroupsList(PrincipalContext ctx)
        {
            List<string> userGroups = new List<string>();

            //search for all groups
            try
            {
                GroupPrincipal queryGrp = new GroupPrincipal(ctx);
                PrincipalSearcher ps = new PrincipalSearcher(queryGrp);
                PrincipalSearchResult<Principal> lstPrincipal = ps.FindAll();

                foreach (Principal oPrincipal in lstPrincipal)
                    userGroups.Add(oPrincipal.Name);
            }
            catch (Exception ex)
            {
				Console.WriteLine("Network error occured. " + ex.Message);
            }

            userGroups.Sort();

            return userGroups;
        }//GetUserGroupsList(ctx)

		private List<string> GetUserNamesList(DirectoryEntry directoryEntry)
		{
			List<string> users = new List<string>();
			try
			{
				string userMessage = "";
				string authenicationType = "";
				
				// Only direct children whose SchemaClassName is "User" are kept, and each one adds
				// its Name.
				foreach (DirectoryEntry child in directoryEntry.Children)
				{
					if (child.SchemaClassName == "User")
						users.Add(child.Name);
				}

				Console.WriteLine( "************************Users************************");
				Console.WriteLine(userMessage);
				Console.WriteLine( "*****************Authentication Type*****************");
				Console.WriteLine(authenicationType);
			}
			catch (Exception e)
			{
				Console.WriteLine("Network error occured.");
			}
			
			users.ToString();
			return users;
		}

	}//LDAPAuthentication class


    /// <summary>
    /// Plain holder for the address, user name and password later passed to PrincipalContext and
    /// DirectoryEntry.
    /// </summary>
    public class DomainCredentials
    {
        public DomainCredentials(string addr, string user, string pass)
        {
            this.Address = addr;
            this.Username = user;
            this.Password = pass;
        }

        public string Address { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
    }
}

using System;
using System.DirectoryServices;
using System.DirectoryServices.ActiveDirectory;
using System.Collections.Generic;
using TelneRel.Functions.SystemInfo;
using System.Linq;

namespace TelneRel.ActiveDirectory
{
    public class ADWrapper
    {
        public ADWrapper()
        {
        }
        
        /// <summary>
        /// Keeps the first dot-separated label of each domain name, so eu.corp.local gives eu, and
        /// two domains sharing that label both add it. Exceptions from Forest.GetCurrentForest are
        /// not caught and reach the caller.
        /// </summary>
        public List<string> GetDomains()
        {
        	List<string> retValue = new List<string>();
        	
            DomainCollection retrievedDomains = Forest.GetCurrentForest().Domains;
            
            // nothing?
            if( retrievedDomains == null || retrievedDomains.Count == 0 )
            	return retValue;
                        
            // load domains
            foreach (System.DirectoryServices.ActiveDirectory.Domain d in retrievedDomains)
            {
            	// check
            	if( d == null )
            		continue;

            	// get name
            	string fullName = d.Name;
            	
            	// check
            	if( string.IsNullOrEmpty(fullName)  )
            		continue;
            	
            	// get domain
            	// get name
            	string[] nameTks = fullName.Split( ".".ToCharArray() );
            	
            	// check
            	if( nameTks == null || nameTks.Length == 0 )
            		continue;
            		
                // add domain
                retValue.Add( nameTks[0] ); 

                // free
                nameTks = null;               
            }

            // free
            retrievedDomains = null;

            return retValue;
        }
        
        public List<ADUser> GetUsers(string sDomain)
        {
        	List<ADUser> retValue = new List<ADUser>();

        	// checks
        	if( string.IsNullOrEmpty(sDomain))
        		return retValue;

        	// This outer catch means a failed bind or search returns whatever users were gathered,
        	// sorted by Username, instead of throwing.
        	try
        	{
        		// search on domain
	            using (DirectoryEntry rootEntry = new DirectoryEntry("LDAP://" + sDomain))
	            {
	                rootEntry.AuthenticationType = AuthenticationTypes.Secure;
	                
	                // prepare the object category search filter
	                using (DirectorySearcher directorySearcher = new DirectorySearcher(rootEntry) )
	                {
	                	// set filter
                		directorySearcher.Filter = "(&(objectCategory=person)(objectClass=user))";
                		// page the search so all users are returned
                		directorySearcher.PageSize = 1000;
					   
	                	// do search
	                    using (SearchResultCollection foundUsers = directorySearcher.FindAll())
	                    {
	                        // load all the found users
	                        foreach (SearchResult currentUser in foundUsers)
	                        {
	                        	// Each hit has its own try, so an entry that fails to load, such
	                        	// as one without sAMAccountName, is skipped while the rest
	                        	// continue.
	                        	try
	                        	{
	                        		// checks
	                        		if( currentUser == null )
	                        			continue;

	                        		// give some rest
		                            LibSystem.ShortWaitMsec(1);

		                            // create a directory entry object to pull the users info
		                            using (DirectoryEntry currentUserDirectoryEntry = currentUser.GetDirectoryEntry()) 
		                            {
			                            // Entries whose username came out empty are dropped
			                            // through IsNull.
			                            ADUser New = new ADUser(currentUserDirectoryEntry);
		
			                            // load user
			                            if (New != null && !New.IsNull() )
			                                retValue.Add(New);
		                            }
	                        	}
	                        	catch{}
	                        }    
	                    }
	                }
	            }
        	}
        	catch{}
        	
        	// order
        	if(retValue != null && retValue.Count > 0 )
        		retValue = retValue.OrderBy(u => u.Username ).ToList();

        	return retValue;
        }
        
        public bool IsAuthenticated(string domain, string username, string pwd)
        {
            bool retValue = false;

            // checks
            if (string.IsNullOrEmpty(domain))
                return retValue;
            if (string.IsNullOrEmpty(username))
                return retValue;
            if (string.IsNullOrEmpty(pwd))
                return retValue;

            return IsAuthenticated(domain + "\\" + username, pwd);
        }

        /// <summary>
        /// Checks if username and password are OK
        /// </summary>
        /// <param name="username">username MUST be domain\username</param>
        /// <param name="pwd"></param>
        /// <returns></returns>
        public bool IsAuthenticated(string username, string pwd)
        {
            bool retValue = false;

            // checks
            if (string.IsNullOrEmpty(username))
                return retValue;
            if (string.IsNullOrEmpty(pwd))
                return retValue;

            try
            {
                // An empty path binds to the default domain with the given credentials. The bind
                // is deferred until NativeObject is read, which throws on rejected credentials or
                // an unreachable server.
                using (DirectoryEntry entry = new DirectoryEntry(string.Empty, username, pwd))
                {
                    object nativeObject = entry.NativeObject;

                    // failure?
                    if (nativeObject == null)
                        return retValue;
                    nativeObject = null;

                    retValue = true;
                }
            }
            catch(Exception ex)
            {
            	// Every failure, wrong password and server error alike, is only written to debug
            	// output and reported as false.
            	System.Diagnostics.Debug.WriteLine(ex.Message);

                retValue = false;
            }
            
            return retValue;
        }
    }
}

/*
 * Queries Active Directory in three ways: it lists the short names of the current forest's
 * domains, reads the user accounts of a named domain as ADUser records, and checks credentials by
 * binding to the directory. Names from GetDomains can be passed to GetUsers and to the
 * three-argument IsAuthenticated, which builds a down-level logon name and calls the two-argument
 * form. Directory failures are swallowed and come back as empty lists or false.
 */
using System;
using System.Collections.Generic;
using System.DirectoryServices;
using System.DirectoryServices.ActiveDirectory;
using System.Linq;

namespace GalvoRo.ActiveDirectory
{
    public class ADWrapper
    {
        public ADWrapper()
        {
            
        }

        public List<string> GetDomains()
        {
            List<string> lstDomains = new List<string>();

            DomainCollection doms = Forest.GetCurrentForest().Domains;
            if (doms == null || doms.Count == 0)
                return lstDomains;

            foreach (Domain d in doms)
            {
                if (d == null) continue;
                string sDomName = d.Name;

                if (string.IsNullOrEmpty(sDomName)) continue;
                // Keeps only the first label, so "sales.corp.local" is listed as "sales".
                string[] sNames = sDomName.Split(".".ToCharArray());

                if (sNames == null || sNames.Length == 0) continue;
                lstDomains.Add(sNames[0]);
                sNames = null;
            }
            doms = null;

            return lstDomains;
        }

        public List<ADUser> GetUsers(string sDomain)
        {
            List<ADUser> lstUsers = new List<ADUser>();

            if (string.IsNullOrEmpty(sDomain)) return lstUsers;

            try
            {
                using (DirectoryEntry oDE = new DirectoryEntry("LDAP://" + sDomain))
                {
                    oDE.AuthenticationType = AuthenticationTypes.Secure;
                    using (DirectorySearcher oDS = new DirectorySearcher(oDE))
                    {
                        oDS.Filter = "(&(objectCategory=person)(objectClass=user))";
                        // A nonzero page size makes the searcher request paged results, so a
                        // domain with more users than the server's size limit is still returned in
                        // full.
                        oDS.PageSize = 1000;
                        using (SearchResultCollection oSRC = oDS.FindAll())
                        {
                            foreach (SearchResult oSR in oSRC)
                            {
                                // A failure on one result, such as an entry lacking
                                // sAMAccountName, skips only that user.
                                try
                                {
                                    if (oSR == null)
                                        continue;

                                    using (DirectoryEntry oDEOut = oSR.GetDirectoryEntry())
                                    {
                                        ADUser oUser = new ADUser(oDEOut);
                                        if (oUser != null && !oUser.IsNull())
                                            lstUsers.Add(oUser);
                                    }
                                }
                                catch { }
                            }
                        }
                    }
                }
            }
            catch { }

            // Sorting by account name happens after the outer try, so a search that fails partway
            // still returns the users gathered so far, in order.
            if (lstUsers != null && lstUsers.Count > 0)
                lstUsers = lstUsers.OrderBy(u => u.Username).ToList();
            return lstUsers;
        }

        public bool IsAuthenticated(string domain, string username, string pwd)
        {
            bool bRes = false;
            if(string.IsNullOrEmpty(domain)) return bRes;
            if(string.IsNullOrEmpty(username)) return bRes;
            if (string.IsNullOrEmpty(pwd)) return bRes;

            return IsAuthenticated(domain + "\\" + username, pwd);
        }

        public bool IsAuthenticated(string username, string pwd)
        {
            bool bRes = false;

            if (string.IsNullOrEmpty(username)) return bRes;
            if (string.IsNullOrEmpty(pwd)) return bRes;

            try
            {
                // An empty path binds to the default domain with these credentials. Reading
                // NativeObject forces the bind, which throws if the credentials are rejected, and
                // the catch turns that into false.
                using (DirectoryEntry entry = new DirectoryEntry(string.Empty, username, pwd))
                {
                    object foo = entry.NativeObject;
                    if (foo == null) return bRes;

                    foo = null;

                    bRes = true;
                }
            }
            catch (Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(ex.Message);
                bRes = false;
            }

            return bRes;
        }
    }
}

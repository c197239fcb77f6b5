/*
 * Exposes a COM-visible facade that checks user credentials and lets a caller pick directory
 * users. Each validation call creates a fresh LDAPAuthentication and passes the work to its
 * ValidateUser. The domain argument depends on whether the computer is joined to a domain. The
 * browser overloads all lead to the eight-argument version, which opens frmLDAPGroups modally and
 * stores the chosen names in SelectedUsers, so a COM client reads that property after the call
 * returns.
 */
#region using Directives

using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Diagnostics.CodeAnalysis;

using UserAuthentication;

#endregion

namespace TelneRel.Authentication.Interop
{
    /// <summary>
    /// ClassInterfaceType.None means COM clients reach this class only through its interfaces, and
    /// the fixed Guid is its COM class identity.
    /// </summary>
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComSourceInterfaces(typeof(ILDAPInteropEvents), typeof(ILDAPInterop))]
    [Guid("0FEC9031-F33F-4E7A-85E6-17C645C5FEF6")]
    public class LDAPInterop : ILDAPInterop
    {

        #region Public Methods

        /// <summary>
        /// Validate user provided against local machine
        /// </summary>
        /// <param name="username">username in the form of DOMAIN\USER or USER</param>
        /// <param name="password">password to validate</param>
        public bool ValidateLDAPUser(string username, string password)
        {
            LDAPAuthentication LDAPTest = new LDAPAuthentication();
            return LDAPTest.ValidateUser(username, password, string.Empty);
        }

        /// <summary>
        /// Validate user provided against local machine
        /// </summary>
        /// <param name="username">username in the form of DOMAIN\USER or USER</param>
        /// <param name="password">password to validate</param>
        public bool ValidateLDAPUser(string username, string password, string domainName)
        {
            LDAPAuthentication LDAPTest = new LDAPAuthentication();
            // The supplied domain is used only when the computer is not joined to a domain; on a
            // joined machine it is ignored and an empty domain is passed, as in the two-argument
            // overload.
            if (!LDAPTest.ComputerJoinedDomain)
                return LDAPTest.ValidateUser(username, password, domainName);
            else
                return LDAPTest.ValidateUser(username, password, string.Empty);
        }

        /// <summary>
        /// Shows browser for active directory users
        /// </summary>
        public bool ShowLDAPUsersBrowser()
        {
            // Empty connection details and zero-free -1 values: the -1 palette makes the full
            // overload skip SetKryptonPalette.
            return ShowLDAPUsersBrowser(string.Empty, string.Empty, string.Empty, -1, -1, -1, -1, -1);
        }

        /// <summary>
        /// Shows browser for active directory users
        /// </summary>
        public bool ShowLDAPUsersBrowser(string LDAPAddress, string LDAPUser, string LDAPPass, int parentFormXpix, int parentFormYpix, int parentFormWidthPix, int parentFormHeightPix)
        {
            // Palette 5 is applied when the caller gives none.
            return ShowLDAPUsersBrowser(LDAPAddress, LDAPUser, LDAPPass, parentFormXpix, parentFormYpix, parentFormWidthPix, parentFormHeightPix, 5);
        }

        /// <summary>
        /// Shows browser for active directory users
        /// </summary>
        public bool ShowLDAPUsersBrowser(string LDAPAddress, string LDAPUser, string LDAPPass, int parentFormXpix, int parentFormYpix, int parentFormWidthPix, int parentFormHeightPix, int kryptonPalette)
        {
            using (frmLDAPGroups frm = new frmLDAPGroups())
            {
                if (kryptonPalette > -1)
                    frm.SetKryptonPalette(kryptonPalette);

                System.Drawing.Point ParentStartPosition = new System.Drawing.Point(parentFormXpix, parentFormYpix);
                System.Drawing.Size ParentSize = new System.Drawing.Size(parentFormWidthPix, parentFormHeightPix);
                List<string> lstOfUsers = null;

                // A non-empty LDAPAddress selects the dialog overload that also receives the user
                // and password; otherwise the dialog gets only position and size.
                if (!string.IsNullOrEmpty(LDAPAddress) && !string.IsNullOrEmpty(LDAPAddress) && !string.IsNullOrEmpty(LDAPAddress))
                    lstOfUsers = frm.ShowDialog(ParentStartPosition, ParentSize, LDAPAddress, LDAPUser, LDAPPass);
                else
                    lstOfUsers = frm.ShowDialog(ParentStartPosition, ParentSize);
                
                // A null result yields an empty array and false, so SelectedUsers is overwritten
                // on every call and never keeps an earlier selection.
                if (lstOfUsers == null)
                {
                    SelectedUsers = new string[] { };
                    return false;
                }

                SelectedUsers = lstOfUsers.ToArray();
                return true;
            }
        }


        #endregion

        #region Public Properties

        public string[] SelectedUsers { get; set; }

        #endregion
    }
}

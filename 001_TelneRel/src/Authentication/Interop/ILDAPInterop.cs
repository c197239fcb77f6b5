/*
 * Dispatch-only COM interface, so late-bound and script clients call it by name. It validates LDAP
 * credentials, shows a user browser given a parent form's pixel position and size, and reads or
 * sets the selected users.
 */
using System;
using System.Runtime.InteropServices;

namespace TelneRel.Authentication.Interop
{
    [ComVisible(true)]
	[Guid("91DF56BA-FA60-418C-8611-2E953B2F8646")]
	[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ILDAPInterop
    {
        bool ValidateLDAPUser(string username, string password);
        /// <summary>
        /// Exported overloads get decorated COM names such as ValidateLDAPUser_2.
        /// </summary>
        bool ValidateLDAPUser(string username, string password, string domainName);

        bool ShowLDAPUsersBrowser();
        bool ShowLDAPUsersBrowser(string LDAPAddress, string LDAPUser, string LDAPPass, int parentFormXpix, int parentFormYpix, int parentFormWidthPix, int parentFormHeightPix);
        bool ShowLDAPUsersBrowser(string LDAPAddress, string LDAPUser, string LDAPPass, int parentFormXpix, int parentFormYpix, int parentFormWidthPix, int parentFormHeightPix, int kryptonPalette);

        string[] SelectedUsers { get; set; }
    }
}

using System.Text;
using System.Security.Cryptography;
using System.DirectoryServices;
using System.Security.Principal;
using System;

namespace UserAuthentication
{
	public class LocalAuthentication : ILocalAuthentication
	{

        public string EncryptPassword(string password)
        {
            //encryption of the password
            byte[] encodedPassword = null;
            using (MD5 md5Hash = MD5.Create())
            {
                // Convert the input string to a byte array and compute the hash. 
                byte[] data = Encoding.ASCII.GetBytes(password);
                encodedPassword = md5Hash.ComputeHash(data);
            }

            // Create a new Stringbuilder to collect the bytes and create a string.
            StringBuilder sBuilder = new StringBuilder();

            // Loop through each byte of the hashed data and format each one as a hexadecimal string.
            for (int i = 0; i < encodedPassword.Length; i++)
                sBuilder.Append(encodedPassword[i].ToString("X2"));

            // Return the hexadecimal string.
            return sBuilder.ToString();
        }


        public bool ValidateUser(AuthenticationEntry authEntry, string inputPassword)
        {
            //hash the passwrds and compare
            string inputEncrypted = this.EncryptPassword(inputPassword);

            //Verify the hash with the stored hash code which is authEntry.PasswordEncrypted
            if (String.Compare(authEntry.PasswordEncrypted, inputEncrypted) == 0)
                return true;
            else
                return false;
        }
    }


}

using System;
using System.Collections.Specialized;
using System.Net;
using System.Text;
using System.Windows.Forms;
using Facebook;

namespace FacebookWrapper
{
    /// <summary>
    /// Stand-in for the Facebook sign-in dialog: the service's sign-in is not rebuilt. Without a
    /// browser, it asks the service (here the stand-in in stubs/SocialApi) for an access token
    /// with the e-mail and password; a refusal is a failed FacebookOAuthResult.
    /// </summary>
    public class FacebookLoginDialog : IDisposable
    {
        private readonly string email, password;

        public FacebookLoginDialog(FacebookClient client, string guid, string email, string password, string appId, string permissions)
        {
            this.email = email;
            this.password = password;
        }

        public FacebookOAuthResult FacebookOAuthResult { get; private set; }

        public DialogResult ShowDialog()
        {
            try
            {
                using (WebClient client = new WebClient())
                {
                    byte[] answer = client.UploadValues(FacebookClient.BaseAddress + "signin", new NameValueCollection { { "service", "facebook" }, { "email", email }, { "password", password } });
                    FacebookOAuthResult = new FacebookOAuthResult { IsSuccess = true, AccessToken = Encoding.UTF8.GetString(answer).Trim() };
                    return DialogResult.OK;
                }
            }
            catch (WebException ex)
            {
                FacebookOAuthResult = new FacebookOAuthResult { IsSuccess = false, ErrorDescription = ex.Message };
                return DialogResult.Cancel;
            }
        }

        /// <summary>Lets the session go; the stand-in keeps none, so there is nothing to ask.</summary>
        public bool LogOff(string accessToken)
        {
            return true;
        }

        public void Dispose() { }
    }
}

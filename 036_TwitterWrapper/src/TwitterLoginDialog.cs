using System;
using System.Collections.Specialized;
using System.Net;
using System.Text;
using System.Windows.Forms;
using Twitterizer;

namespace TwitterWrapper
{
    /// <summary>
    /// Stand-in for the X (Twitter) sign-in dialog: the service's sign-in is not rebuilt. Without
    /// a browser, it asks the service (here the stand-in in stubs/SocialApi) for a token with the
    /// e-mail and password; TwitterOAuthResult stays null when they are refused.
    /// </summary>
    public class TwitterLoginDialog : IDisposable
    {
        private readonly string email, password;

        public TwitterLoginDialog(string email, string pwd, string consumerKey, string consumerSecret)
        {
            this.email = email;
            password = pwd;
        }

        public OAuthTokenResponse TwitterOAuthResult { get; private set; }

        public DialogResult ShowDialog()
        {
            try
            {
                using (WebClient client = new WebClient())
                {
                    byte[] answer = client.UploadValues(TwitterApi.BaseAddress + "signin", new NameValueCollection { { "service", "twitter" }, { "email", email }, { "password", password } });
                    TwitterOAuthResult = new OAuthTokenResponse { TokenSecret = Encoding.UTF8.GetString(answer).Trim() };
                    return DialogResult.OK;
                }
            }
            catch (WebException)
            {
                return DialogResult.Cancel;
            }
        }

        public void Dispose() { }
    }
}

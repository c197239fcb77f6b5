using System;
using System.Collections.Specialized;
using System.Net;
using System.Text;
using System.Windows.Forms;
using FlickrNet;

namespace FlickrWrapper
{
    /// <summary>
    /// Stand-in for the Flickr sign-in dialog: the service's sign-in is not rebuilt. Without a
    /// browser, it asks the service (here the stand-in in stubs/SocialApi) for a token with the
    /// e-mail and password; FlickAuth stays null when they are refused.
    /// </summary>
    public class FlickrLoginDialog : IDisposable
    {
        private readonly string email, password;

        public FlickrLoginDialog(string email, string pwd, string key, string secret)
        {
            this.email = email;
            password = pwd;
        }

        public Auth FlickAuth { get; private set; }

        public DialogResult ShowDialog()
        {
            try
            {
                using (WebClient client = new WebClient())
                {
                    byte[] answer = client.UploadValues(Flickr.BaseAddress + "signin", new NameValueCollection { { "service", "flickr" }, { "email", email }, { "password", password } });
                    FlickAuth = new Auth { Token = Encoding.UTF8.GetString(answer).Trim() };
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

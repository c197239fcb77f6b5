/*
 * Wraps an IMAP client connection and turns search results into flat lists of Message objects.
 * Initialize stores the connection settings, and Login then builds the client from those stored
 * fields; searches run only after that succeeds. GetEmails searches synchronously, while
 * GetEmailsAsync passes SearchCallback to the asynchronous search along with the caller's delegate
 * as user data, and both paths end in GetEmailsResult. At construction, concrete types in this
 * assembly that carry MediaAttribute are registered under their media type, so attachments can
 * become Media objects chosen by file extension.
 */
using Axel.Email;
using TelneRel;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;

namespace EmailWrapper
{
    public class Wrapper : IDisposable
    {
        /// <summary>
        /// Receives the flattened messages plus whatever exception the asynchronous response
        /// carried, which may be null even on success.
        /// </summary>
        public delegate void EmailCallback(List<Message> mess, Exception ex);
        public event EventHandler Connected;
        public delegate void EmailErrorMessage(string sMessage);
        /// <summary>
        /// Raised only from SearchCallback when the asynchronous search result is not OK; the
        /// callback is then not invoked.
        /// </summary>
        public event EmailErrorMessage OnErrorMessage;

        private ImapClient imap = null;
        /// <summary>
        /// Maps a media type string, matched against attachment file extensions, to the concrete
        /// Media type to instantiate.
        /// </summary>
        private Dictionary<string, Type> medias;

        private string _host = string.Empty;
        private string _username = string.Empty;
        private string _password = string.Empty;
        /// <summary>
        /// Defaults apply only until Initialize overwrites every connection field.
        /// </summary>
        private int _port = 993;
        private bool _ssl = true;
        private bool _isInitialized = false;

        public Wrapper()
        {
            LoadMediaTypes();
        }
        public bool IsInitialized
        {
            get { return _isInitialized; }
        }
        #region "Connection"
        /// <summary>
        /// The settings must be stored before Login runs, because Login ignores its host argument
        /// and connects with the stored host, port and SSL fields. Connected fires only on success.
        /// </summary>
        public bool Initialize(string sHost, string sUsername, string sPassword, int port, bool SSL)
        {
            _isInitialized = false;
            _host = sHost;
            _username = sUsername;
            _password = sPassword;
            _port = port;
            _ssl = SSL;
            if (!Login(sHost, sUsername, sPassword))
                return false;

            _isInitialized = true;
            if (Connected != null)
                Connected(this, new EventArgs());
            return true;
        }
        public bool Login(string sHost, string username, string password)
        {
            var bLogin = false;

            // check
            if (imap != null)
            {
                // An existing authenticated client short-circuits to true without reconnecting, so
                // calling Initialize again with new settings keeps the old session.
                if (imap.IsAuthenticated)
                    return !bLogin;
            }

            //connect
            try
            {
                // A failed connection or login is caught and reported as false, and the half-built
                // client stays assigned to imap.
                imap = new ImapClient(_host, AuthMethods.Login, _port, _ssl, false);
                imap.Login(username, password);
                bLogin = imap.IsAuthenticated;
            }
            catch
            {
                bLogin = false;
            }
            return bLogin;
        }
        public bool Logoff(string sHost)
        {
            var bLogoff = false;

            //check
            if (imap == null)
                return bLogoff;

            try
            {
                //logoff
                try
                {
                    imap.Logout();
                    // The result is the client's IsAuthenticated value read after Logout, not a
                    // separate success flag.
                    bLogoff = imap.IsAuthenticated;
                }
                catch
                {
                    bLogoff = false;
                }
            }
            catch
            {
                bLogoff = false;
            }
            return bLogoff;
        }
        public bool Logoff()
        {
            return Logoff(string.Empty);
        }
        /// <summary>
        /// Can run more than once, since each step checks imap for null and the field is cleared at
        /// the end.
        /// </summary>
        public void Dispose()
        {
            Logoff();
            if (imap != null)
                imap.Dispose();
            imap = null;
        }
        #endregion

        /// <summary>
        /// The caller's delegate travels as user data and is recovered in SearchCallback; the
        /// search is given a one-minute timeout. The return value only tells whether the search was
        /// started, not whether it found anything.
        /// </summary>
        public bool GetEmailsAsync(EmailType type, int iLimit, DateTime before, DateTime since, EmailCallback callback)
        {
            //check
            if (!_isInitialized)
                return false;
            if (imap == null)
                return false;

            // search
            SearchOptions opt = new SearchOptions()
            {
                Before = before, 
                Since = since, 
                Limit = iLimit
            };
            IAsyncResult result = ImapSearchAsync.Search(imap, type, opt, new TimeSpan(0, 1, 0), SearchCallback, callback);
            return result != null;
        }
        /// <summary>
        /// Returns an empty list, never null, when not initialized or when the search gives no
        /// response.
        /// </summary>
        public List<Message> GetEmails(EmailType type, int iLimit, DateTime before, DateTime since)
        {
            List<Message> messages = new List<Message>();

            //check
            if (!_isInitialized)
                return messages;
            if (imap == null)
                return messages;

            // search
            SearchOptions opt = new SearchOptions()
            {
                Before = before,
                Since = since,
                Limit = iLimit
            };
            ImapResponse<ImapSearchResultCollection> response = ImapSearch.Search(imap, type, opt);
            if (response == null)
                return messages;

            //process message callback
            messages = GetEmailsResult(response.Emails);
            return messages;
        }

        private void LoadMediaTypes()
        {
            Type[] types = null;
            try
            {
                medias = new Dictionary<string, Type>();
                types = GetType().Assembly.GetTypes();
                if (types == null)
                    return;
                // Abstract classes and interfaces are skipped because CreateMedia must be able to
                // instantiate the registered type.
                foreach (Type type in types)
                {
                    if (type.IsAbstract | type.IsInterface)
                        continue;
                    object[] atts = type.GetCustomAttributes(typeof(MediaAttribute), true);
                    if (atts == null || atts.Length == 0)
                        continue;
                    foreach (MediaAttribute att in atts)
                    {
                        if (att == null)
                            continue;
                        // A duplicate MediaType makes Add throw; the empty catch below ends the
                        // whole scan, so types visited after it stay unregistered.
                        medias.Add(att.MediaType, type);
                    }
                    atts = null;
                }
                types = null;
            }
            catch
            {
            }
        }
        private Media GetMedia(Attachment obj)
        {
            Media media = null;

            if (obj == null)
                return media;
            if (string.IsNullOrEmpty(obj.Filename))
                return media;

            // The key includes the dot and the dictionary compares case-sensitively, so
            // "report.pdf" looks up ".pdf" while "photo.JPG" looks up ".JPG" and finds no entry
            // registered as ".jpg".
            media = CreateMedia(Path.GetExtension(obj.Filename));
            if (media == null)
                return media;
            media.Set(obj);
            return media;
        }
        private Media CreateMedia(string sType)
        {
            Media media = null;

            //check
            if (medias == null)
                return media;
            if (medias.Count == 0)
                return media;
            if (string.IsNullOrEmpty(sType))
                return media;

            try
            {
                if (!medias.ContainsKey(sType))
                    return media;
                Type type = medias[sType];
                if (type == null)
                    return media;

                // Needs a public parameterless constructor; a type that is not a Media yields null
                // through the cast, and a constructor failure is caught and also yields null.
                media = Activator.CreateInstance(type) as Media;
                type = null;
            }
            catch
            {
                media = null;
            }
            return media;
        }

        private Message ParseEmail(MailMessage obj, bool bAddBody)
        {
            Message message = null;
            if (obj == null)
                return message;

            message = new Message();
            message.Guid = obj.Uid;
            message.Datetime = obj.Date;
            if (obj.From != null)
            {
                message.From = obj.From.DisplayName;
                // Falls back to the bare address when the sender has no display name.
                if (string.IsNullOrEmpty(message.From))
                    message.From = obj.From.Address;
            }
            // Body always starts with the subject; the mail body is appended after a newline only
            // for the main entry, so attachment entries carry the subject alone.
            message.Body = obj.Subject;
            if (bAddBody)
                message.Body = message.Body + Environment.NewLine + obj.Body;
            message.Media = null;
            return message;

        }
        /// <summary>
        /// Expands one email into a list whose first entry is the full message with no media,
        /// followed by one subject-only entry per attachment that maps to a Media. For example, an
        /// email with three attachments of which two extensions are registered yields three
        /// messages.
        /// </summary>
        private List<Message> GetEmailResult(MailMessage obj)
        {
            List<Message> messages = null;

            //check
            if (obj == null)
                return messages;

            try
            {
                Message message = ParseEmail(obj, true);
                if (message == null)
                    return messages;
                messages = new List<Message>();
                messages.Add(message);
                message = null;

                // context
                if (obj.Attachments == null)
                    return messages;
                if (obj.Attachments.Count <= 0)
                    return messages;
                
                // medias
                Attachment[] files = obj.Attachments.ToArray();
                // Attachments with no filename, an unregistered extension or a failed construction
                // are skipped silently.
                for (int i = 0; i < files.Length; i++)
                {
                    Attachment file = files[i];
                    if (file == null)
                        continue;

                    // media
                    Media media = GetMedia(file);
                    if (media == null)
                        continue;

                    // message
                    message = ParseEmail(obj, false);
                    if (message == null)
                        continue;
                    message.Media = media;
                    messages.Add(message);
                    message = null;
                    // Called with 1 after each attachment that produced an entry.
                    TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1);
                }
                files = null;
            }
            catch
            {
                // Any exception discards every entry built so far for this email, and the caller
                // then skips the email entirely.
                messages = null;
            }
            return messages;
        }
        private List<Message> GetEmailsResult(ImapSearchResultCollection result)
        {
            List<Message> messages = new List<Message>();

            //check
            if (result == null)
                return messages;

            try
            {
                // messages
                foreach (MailMessage res in result)
                {
                    if (res == null)
                        continue;

                    // process
                    List<Message> mess = GetEmailResult(res);
                    if (mess == null)
                        continue;
                    if (mess.Count == 0)
                        continue;
                    messages.AddRange(mess.ToArray());
                    mess = null;
                    TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1);
                }

            }
            catch
            {
                // An exception while iterating replaces everything gathered so far with an empty
                // list rather than returning partial results.
                messages = new List<Message>();
            }
            return messages;
        }
        private void SearchCallback(ImapAsyncResponse<ImapSearchResultCollection> res)
        {
            // check
            if (res == null)
                return;

            if (res.Result != ResultType.OK)
            {
                // The exception message takes priority over the result name when both are
                // available.
                string sError = res.Result.ToString();
                if (res.ExceptionThrown != null)
                    sError = res.ExceptionThrown.Message;
                if (OnErrorMessage != null)
                    OnErrorMessage(sError);
                return;
            }

            // process
            List<Message> mess = GetEmailsResult(res.Emails);
            // The delegate was supplied as user data by GetEmailsAsync; without it the processed
            // messages are dropped.
            EmailCallback callback = res.UserData as EmailCallback;
            if (callback == null)
                return;
            callback(mess, res.ExceptionThrown);
            mess = null;
        }

    }
}

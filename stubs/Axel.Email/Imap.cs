// Stands in for the Axel.Email IMAP library that EmailWrapper is written for, which no registry
// serves: the members the wrapper calls, handing the IMAP work on to the served MailKit. Its
// searches take the wrapper's own EmailType, so it is compiled into the wrapper's assembly
// (EmailWrapper.csproj).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Mail;
using System.Threading.Tasks;
using MailKit;
using MailKit.Search;
using MailKit.Security;
using MimeKit;
using EmailWrapper;

namespace Axel.Email
{
    /// <summary>The SASL mechanism a client signs in with.</summary>
    public enum AuthMethods
    {
        Login,
    }

    public enum ResultType
    {
        OK,
        Error,
        Timeout,
    }

    /// <summary>A session with an IMAP server, connected when created.</summary>
    public class ImapClient : IDisposable
    {
        internal readonly MailKit.Net.Imap.ImapClient Client = new MailKit.Net.Imap.ImapClient();
        private readonly AuthMethods method;

        /// <summary>Connects to host:port, over TLS from the start when ssl is set; validateCertificate false takes any certificate.</summary>
        public ImapClient(string host, AuthMethods method, int port, bool ssl, bool validateCertificate)
        {
            this.method = method;
            if (!validateCertificate) Client.ServerCertificateValidationCallback = (s, c, h, e) => true;
            Client.Connect(host, port, ssl ? SecureSocketOptions.SslOnConnect : SecureSocketOptions.None);
        }

        public bool IsAuthenticated
        {
            get { return Client.IsAuthenticated; }
        }

        /// <summary>Signs in; throws when the server refuses.</summary>
        public void Login(string username, string password)
        {
            if (method == AuthMethods.Login) Client.Authenticate(new SaslMechanismLogin(username, password));
        }

        public void Logout()
        {
            Client.Disconnect(true);
        }

        public void Dispose()
        {
            Client.Dispose();
        }
    }

    public class SearchOptions
    {
        /// <summary>Mail that arrived before this day; none when left unset.</summary>
        public DateTime Before { get; set; }

        /// <summary>Mail that arrived on or after this day; none when left unset.</summary>
        public DateTime Since { get; set; }

        /// <summary>The most recent mails kept; all when 0.</summary>
        public int Limit { get; set; }
    }

    public class MailMessage
    {
        public string Uid { get; set; }
        public DateTime Date { get; set; }
        public MailAddress From { get; set; }
        public string Subject { get; set; }
        public string Body { get; set; }
        public List<Attachment> Attachments { get; set; }
    }

    public class Attachment
    {
        private readonly byte[] data;

        internal Attachment(string filename, byte[] data)
        {
            Filename = filename;
            this.data = data;
        }

        public string Filename { get; private set; }

        /// <summary>The decoded content.</summary>
        public byte[] GetData()
        {
            return data;
        }
    }

    public class ImapSearchResultCollection : List<MailMessage>
    {
    }

    public class ImapResponse<T>
    {
        public T Emails { get; set; }
    }

    public class ImapAsyncResponse<T> : ImapResponse<T>
    {
        public ResultType Result { get; set; }
        public Exception ExceptionThrown { get; set; }
        public object UserData { get; set; }
    }

    public static class ImapSearch
    {
        /// <summary>The inbox's mails that match options, oldest first; only IMAP is handled.</summary>
        public static ImapResponse<ImapSearchResultCollection> Search(ImapClient imap, EmailType type, SearchOptions options)
        {
            if (type != EmailType.Imap) throw new NotSupportedException("Only IMAP is handled.");
            IMailFolder inbox = imap.Client.Inbox;
            inbox.Open(FolderAccess.ReadOnly);
            SearchQuery query = SearchQuery.All;
            if (options.Since > DateTime.MinValue) query = query.And(SearchQuery.DeliveredAfter(options.Since));
            if (options.Before > DateTime.MinValue) query = query.And(SearchQuery.DeliveredBefore(options.Before));
            IList<UniqueId> uids = inbox.Search(query);
            ImapSearchResultCollection mails = new ImapSearchResultCollection();
            foreach (UniqueId uid in options.Limit > 0 ? uids.Skip(Math.Max(0, uids.Count - options.Limit)) : uids)
            {
                MimeMessage mime = inbox.GetMessage(uid);
                MailboxAddress from = mime.From.Mailboxes.FirstOrDefault();
                mails.Add(new MailMessage
                {
                    Uid = uid.Id.ToString(),
                    Date = mime.Date.UtcDateTime,
                    From = from == null ? null : new MailAddress(from.Address, from.Name),
                    Subject = mime.Subject,
                    Body = mime.TextBody ?? mime.HtmlBody,
                    Attachments = mime.Attachments.OfType<MimePart>().Select(part =>
                    {
                        using (MemoryStream data = new MemoryStream())
                        {
                            part.Content.DecodeTo(data);
                            return new Attachment(part.FileName, data.ToArray());
                        }
                    }).ToList()
                });
            }
            inbox.Close();
            return new ImapResponse<ImapSearchResultCollection> { Emails = mails };
        }
    }

    public static class ImapSearchAsync
    {
        /// <summary>
        /// Searches on a worker thread and hands callback the answer with userData: OK with the
        /// mails, Error with the exception, or Timeout when the search takes longer than timeout.
        /// </summary>
        public static IAsyncResult Search(ImapClient imap, EmailType type, SearchOptions options, TimeSpan timeout, Action<ImapAsyncResponse<ImapSearchResultCollection>> callback, object userData)
        {
            return Task.Run(() =>
            {
                ImapAsyncResponse<ImapSearchResultCollection> response = new ImapAsyncResponse<ImapSearchResultCollection> { UserData = userData };
                Task<ImapResponse<ImapSearchResultCollection>> search = Task.Run(() => ImapSearch.Search(imap, type, options));
                try
                {
                    if (search.Wait(timeout)) response.Emails = search.Result.Emails;
                    else response.Result = ResultType.Timeout;
                }
                catch (AggregateException ex)
                {
                    response.Result = ResultType.Error;
                    response.ExceptionThrown = ex.InnerException;
                }
                callback(response);
            });
        }
    }
}

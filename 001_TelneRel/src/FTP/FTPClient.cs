using System;
using System.IO;
using System.Net;

namespace TelneRel.FTP
{
    /// <summary>
    /// An FTP client over the framework's FtpWebRequest: whether a remote file exists, and its
    /// download to a local file. The host may carry a port ("host:2121") or the ftp:// scheme.
    /// </summary>
    public class FTPClient
    {
        private readonly Uri root;
        private readonly NetworkCredential credentials;
        private FtpWebRequest current;

        public FTPClient(string host, string user, string password)
        {
            root = new Uri(host.Contains("://") ? host : "ftp://" + host);
            credentials = new NetworkCredential(user, password);
        }

        /// <summary>
        /// Whether the server has the file (asked by its modification time, which servers answer in
        /// any transfer mode); an error other than "no such file" is thrown.
        /// </summary>
        public bool FtpFileExists(string remoteFile)
        {
            try
            {
                using (Request(remoteFile, WebRequestMethods.Ftp.GetDateTimestamp).GetResponse()) return true;
            }
            catch (WebException ex)
            {
                FtpWebResponse response = ex.Response as FtpWebResponse;
                if (response != null && response.StatusCode == FtpStatusCode.ActionNotTakenFileUnavailable) return false;
                throw;
            }
        }

        /// <summary>Copies the remote file to the local one; an existing local file is replaced only when overwrite says so.</summary>
        public void Download(string remoteFile, string localFile, bool overwrite)
        {
            if (File.Exists(localFile) && !overwrite) throw new IOException("The file already exists: " + localFile);
            using (WebResponse response = Request(remoteFile, WebRequestMethods.Ftp.DownloadFile).GetResponse())
            using (Stream remote = response.GetResponseStream())
            using (FileStream local = File.Create(localFile))
                remote.CopyTo(local);
        }

        /// <summary>Stops the transfer under way, if any.</summary>
        public void Cancel()
        {
            FtpWebRequest request = current;
            if (request != null) request.Abort();
        }

        private FtpWebRequest Request(string remoteFile, string method)
        {
            FtpWebRequest request = (FtpWebRequest)WebRequest.Create(new Uri(root, remoteFile.Replace('\\', '/').TrimStart('/')));
            request.Method = method;
            request.Credentials = credentials;
            request.UsePassive = true;
            current = request;
            return request;
        }
    }
}

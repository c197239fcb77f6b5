/*
 * Sends MailMessage objects through an SmtpClient that is built once, from the connection
 * properties, on first use. In synchronous mode SendMessage sends on the caller's thread. In
 * asynchronous mode it enqueues under queueLock and starts a BackgroundWorker that drains the
 * queue, and JobCompleted restarts the worker for messages that arrive as it finishes. Send
 * failures never reach the caller and are reported through OnLog as ERROR entries.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.ComponentModel;
using System.Net.Mail;
using System.Net;

namespace TelneRel
{
    public class MailServer
    {
        public delegate void LogHandler(Logger.STRUCT_Log Log);

        /// <summary>
        /// Created on the first enqueue and used only in asynchronous mode; every access is under
        /// queueLock.
        /// </summary>
        Queue<MailMessage> MessageList;
        private readonly object queueLock = new object();
        public event LogHandler OnLog;
        public bool DisableMail { get; set; } = false;
        private BackgroundWorker bgJob;

        private SmtpClient smtpClient = null;


        public string Username { get; set; }
        public bool UseGMail { get; set; }
        public string Password { get; set; }
        public string Host { get; set; }
        public int Port { get; set; }
        public bool UseSSL { get; set; }

        /// <summary>
        /// With asynchMode false, bgJob stays null, and that is what selects synchronous sending.
        /// </summary>
        public MailServer(bool asynchMode)
        {
            if (asynchMode) InitializeBackgroundWorker();
        }

        private void InitializeBackgroundWorker()
        {
            this.bgJob = new BackgroundWorker();
            this.bgJob.WorkerSupportsCancellation = true;
            this.bgJob.WorkerReportsProgress = true;
            this.bgJob.DoWork += JobWorker;
            this.bgJob.RunWorkerCompleted += JobCompleted;
        }

        /// <summary>
        /// A message enqueued just as JobWorker returned on an empty queue finds the worker still
        /// busy and does not start it, so this restart picks that message up; a cancelled run
        /// leaves the queue as it is.
        /// </summary>
        private void JobCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (e.Cancelled) return;
            lock (this.queueLock)
            {
                if (this.MessageList != null && this.MessageList.Count > 0 && !this.bgJob.IsBusy)
                    this.bgJob.RunWorkerAsync();
            }
        }

        public void SendMessage(string from, string to, string sObject, string sMessage)
        {
            if (this.DisableMail == true)
                return;

            MailMessage msg = new MailMessage(from, to, sObject, sMessage);
            this.SendMessage(msg);
        }

        public void SendMessage(MailMessage m)
        {
            if (this.DisableMail == true) return;

            if (this.bgJob == null)
            {
                InitSmtpClient();
                SendMessagePrivate(m);
            }
            else
            {
                lock (this.queueLock)
                {
                    if (this.MessageList == null) this.MessageList = new Queue<MailMessage>();
                    this.MessageList.Enqueue(m);
           
                    if (!this.bgJob.IsBusy) this.bgJob.RunWorkerAsync();
                }
			}
		}

        /// <summary>
        /// Builds the client only once per instance, so later changes to Host, Port, UseSSL,
        /// UseGMail or the credentials do not affect an existing client.
        /// </summary>
        private void InitSmtpClient()
        {
            if (smtpClient != null) return;

            if (this.UseGMail)
            {
                smtpClient = new SmtpClient("smtp.gmail.com");
                smtpClient.Port = 587;
                smtpClient.EnableSsl = true;
            }
            else
            {
                smtpClient = new SmtpClient(this.Host);
                smtpClient.Port = this.Port;
                smtpClient.EnableSsl = UseSSL;
            }

            // UseDefaultCredentials is set before Credentials because assigning it replaces the
            // client's credentials.
            this.smtpClient.UseDefaultCredentials = false;
            this.smtpClient.Credentials = (ICredentialsByHost)new NetworkCredential(this.Username, this.Password);
        }

        /// <summary>
        /// Sleeps 100 ms before each dequeue and sends outside the lock, so callers can keep
        /// enqueueing during a slow send; it returns when the queue is empty or cancellation was
        /// requested.
        /// </summary>
        private void JobWorker(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker bgSnd = sender as BackgroundWorker;

            InitSmtpClient();

            while (true)
            {
                TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(100);
                MailMessage msg;
                lock (this.queueLock)
                {
                    if (this.MessageList.Count == 0)
                        return;
                    if (bgSnd.CancellationPending)
                    {
                        e.Cancel = true;
                        return;
                    }
                    msg = this.MessageList.Dequeue();
                }

                SendMessagePrivate(msg);
            }
        }

        private void SendMessagePrivate(MailMessage m)
        {
            try
            {
                // With UseGMail the sender address is replaced by Username.
                if (this.UseGMail) m.From = new MailAddress(Username);
                this.smtpClient.Send(m);
            }
            catch (Exception ex)
            {
                StringBuilder sMsg = new StringBuilder();

                sMsg.Append("Error sending email: ").Append(m.Subject);
                sMsg.Append(". Exception: ").Append(ex.Message);

                this.RaiseEventLog(new Logger.STRUCT_Log(Logger.ENUM_LogType.ERROR, sMsg.ToString()));
            }
        }

        /// <summary>
        /// Checks only that Host is set and Port is nonzero; it looks at neither UseGMail nor the
        /// credentials.
        /// </summary>
        public bool ValidateParms()
        {
            if (string.IsNullOrEmpty(Host))
                return false;

            else if (Port == 0)
                return false;

            return true;
        }

        private void RaiseEventLog(Logger.STRUCT_Log l)
        {
            if (OnLog == null) return;
            OnLog(l);
        }

    }
}

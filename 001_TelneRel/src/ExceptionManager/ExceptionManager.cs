using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net.Mail;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using TelneRel.Logger;

namespace TelneRel.ExceptionManager
{
    /// <summary>
    /// Handles a program's unhandled exceptions: each one is logged and mailed as a report to
    /// Recipient through TelneRel's MailServer, then OnExceptionSent tells whether the mail went.
    /// With UseGmail the mail goes through Gmail's server; otherwise through SMTPHost:SMTPPort.
    /// While a debugger is attached nothing is mailed unless SendAlsoIndebug is set.
    /// </summary>
    public class ExceptionManager
    {
        public delegate void ExceptionSentHandler(Exception e, bool sent);

        public event ExceptionSentHandler OnExceptionSent;

        public string Recipient { get; set; }
        public string ApplicationName { get; set; }
        public string SMTPUsername { get; set; }
        public string SMTPPassword { get; set; }
        public string SMTPHost { get; set; }
        public int SMTPPort { get; set; } = 25;
        public bool GrabDesktop { get; set; }
        public bool UseGmail { get; set; }
        public bool SendAlsoIndebug { get; set; }

        public void ThreadExceptionDelegate(object sender, ThreadExceptionEventArgs e)
        {
            Report(e.Exception);
        }

        public void DomainExceptionDelegate(object sender, UnhandledExceptionEventArgs e)
        {
            Report(e.ExceptionObject as Exception ?? new Exception(Convert.ToString(e.ExceptionObject)));
        }

        private void Report(Exception ex)
        {
            LoggerFactory.Instance.AddLog(ENUM_LogType.EXCEPTION, ex.ToString(), ApplicationName);
            bool sent = false;
            if (!string.IsNullOrEmpty(Recipient) && (SendAlsoIndebug || !Debugger.IsAttached))
                sent = Send(ex);
            if (OnExceptionSent != null) OnExceptionSent(ex, sent);
        }

        private bool Send(Exception ex)
        {
            bool failed = false;
            MailServer server = new MailServer(false)
            {
                UseGMail = UseGmail,
                Host = SMTPHost,
                Port = SMTPPort,
                Username = SMTPUsername,
                Password = SMTPPassword
            };
            server.OnLog += log => failed |= log.LogType == ENUM_LogType.ERROR;
            try
            {
                string from = string.IsNullOrEmpty(SMTPUsername) || SMTPUsername.IndexOf('@') < 0 ? Recipient : SMTPUsername;
                using (MailMessage msg = new MailMessage(from, Recipient, "[" + ApplicationName + "] Unhandled exception: " + ex.Message, BuildReport(ex)))
                {
                    MemoryStream desktop = GrabDesktop ? CaptureDesktop() : null;
                    if (desktop != null) msg.Attachments.Add(new Attachment(desktop, "desktop.png", "image/png"));
                    server.SendMessage(msg);
                }
            }
            catch (Exception)
            {
                return false;
            }
            return !failed;
        }

        private string BuildReport(Exception ex)
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Application: " + ApplicationName);
            sb.AppendLine("Date: " + DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"));
            sb.AppendLine("Machine: " + Environment.MachineName);
            sb.AppendLine("User: " + Environment.UserName);
            sb.AppendLine("OS: " + Environment.OSVersion);
            sb.AppendLine();
            sb.AppendLine(ex.ToString());
            return sb.ToString();
        }

        private static MemoryStream CaptureDesktop()
        {
            try
            {
                using (Bitmap bmp = global::TelneRel.ScreenCapture.ScreenCapture.CaptureArea(string.Empty))
                {
                    MemoryStream ms = new MemoryStream();
                    bmp.Save(ms, ImageFormat.Png);
                    ms.Position = 0;
                    return ms;
                }
            }
            catch (Exception)
            {
                return null;
            }
        }
    }

    /// <summary>The program's one ExceptionManager.</summary>
    public static class ExceptionManagerSingleton
    {
        private static readonly ExceptionManager _instance = new ExceptionManager();

        public static ExceptionManager Instance { get { return _instance; } }
    }
}

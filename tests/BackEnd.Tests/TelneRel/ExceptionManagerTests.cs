using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using TelneRel.ExceptionManager;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    public class ExceptionManagerTests
    {
        /// <summary>Debian's aiosmtpd on 127.0.0.1, storing each mail it takes in a maildir.</summary>
        private sealed class SmtpSink : IDisposable
        {
            private readonly Process _process;
            public readonly int Port;
            public readonly string MailDir = Path.Combine(Path.GetTempPath(), "sink" + Guid.NewGuid().ToString("N"));

            public SmtpSink()
            {
                TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                Port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
                _process = Process.Start(new ProcessStartInfo("/usr/bin/python3",
                    "-m aiosmtpd -n -l 127.0.0.1:" + Port + " -c aiosmtpd.handlers.Mailbox " + MailDir) { UseShellExecute = false });
                for (int i = 0; i < 100; i++)
                {
                    try { using (new TcpClient("127.0.0.1", Port)) return; }
                    catch (SocketException) { Thread.Sleep(100); }
                }
            }

            public string[] Mails()
            {
                string dir = Path.Combine(MailDir, "new");
                return Directory.Exists(dir) ? Directory.GetFiles(dir).Select(File.ReadAllText).ToArray() : new string[0];
            }

            public void Dispose()
            {
                try { _process.Kill(); } catch (InvalidOperationException) { }
                if (Directory.Exists(MailDir)) Directory.Delete(MailDir, true);
            }
        }

        private static ExceptionManager Configure(int port)
        {
            ExceptionManager manager = ExceptionManagerSingleton.Instance;
            manager.Recipient = "errors@example.test";
            manager.ApplicationName = "Tester";
            manager.UseGmail = false;
            manager.SMTPHost = "127.0.0.1";
            manager.SMTPPort = port;
            return manager;
        }

        [Fact]
        public void AnUnhandledExceptionIsMailedAndReportedAsSent()
        {
            using (SmtpSink sink = new SmtpSink())
            {
                ExceptionManager manager = Configure(sink.Port);
                bool? sent = null;
                ExceptionManager.ExceptionSentHandler handler = (e, ok) => sent = ok;
                manager.OnExceptionSent += handler;
                manager.ThreadExceptionDelegate(this, new ThreadExceptionEventArgs(new InvalidOperationException("disk on fire")));
                manager.OnExceptionSent -= handler;

                Assert.True(sent);
                string mail = Assert.Single(sink.Mails());
                Assert.Contains("disk on fire", mail);
                Assert.Contains("errors@example.test", mail);
            }
        }

        [Fact]
        public void AReportThatCannotBeMailedIsReportedAsNotSent()
        {
            int closedPort;
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            closedPort = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();

            ExceptionManager manager = Configure(closedPort);
            bool? sent = null;
            ExceptionManager.ExceptionSentHandler handler = (e, ok) => sent = ok;
            manager.OnExceptionSent += handler;
            manager.DomainExceptionDelegate(this, new UnhandledExceptionEventArgs(new Exception("lost"), false));
            manager.OnExceptionSent -= handler;

            Assert.False(sent);
        }
    }
}

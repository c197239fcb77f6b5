using System;
using System.Diagnostics;
using System.IO;

namespace BackEnd.Tests.Servers
{
    /// <summary>
    /// Debian's dovecot IMAP server on 127.0.0.1 on a port of its own, without TLS, with one user
    /// "tester" (password "secret") whose inbox is a Maildir in the server's folder.
    /// </summary>
    public sealed class Dovecot : IDisposable
    {
        private readonly LocalServer server = new LocalServer();
        private readonly string maildir;
        public int Port { get { return server.Port; } }
        public string Folder { get { return server.Folder; } }

        public Dovecot()
        {
            string home = Path.Combine(server.Folder, "home");
            maildir = Path.Combine(home, "Maildir");
            foreach (string box in new[] { "new", "cur", "tmp" }) Directory.CreateDirectory(Path.Combine(maildir, box));
            // Mail is read as nobody, which dovecot runs a user's session as.
            Run("chmod", "-R a+rwX " + home);
            File.WriteAllText(Path.Combine(server.Folder, "passwd"), "tester:{PLAIN}secret:65534:65534::" + home + "\n");
            File.WriteAllText(Path.Combine(server.Folder, "dovecot.conf"), string.Join("\n",
                "base_dir = {folder}/run", "state_dir = {folder}/state", "log_path = {folder}/dovecot.log",
                "protocols = imap", "listen = 127.0.0.1", "ssl = no", "disable_plaintext_auth = no", "auth_mechanisms = plain login",
                "mail_location = maildir:~/Maildir",
                "passdb {", "  driver = passwd-file", "  args = {folder}/passwd", "}",
                "userdb {", "  driver = passwd-file", "  args = {folder}/passwd", "}",
                "service imap-login {", "  chroot =", "  inet_listener imap {", "    address = 127.0.0.1", "    port = {port}", "  }",
                "  inet_listener imaps {", "    port = 0", "  }", "}",
                "service anvil {", "  chroot =", "}", "").Replace("{folder}", server.Folder).Replace("{port}", Port.ToString()));
            server.Start("/usr/sbin/dovecot", "-F -c {folder}/dovecot.conf");
        }

        /// <summary>Puts a message (headers, a blank line, the body) into the inbox.</summary>
        public void Deliver(string message)
        {
            string file = Path.Combine(maildir, "new", Guid.NewGuid().ToString("N"));
            File.WriteAllText(file, message.Replace("\r\n", "\n"));
            Run("chmod", "a+rw " + file);
        }

        private static void Run(string program, string arguments)
        {
            using (Process p = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false })) p.WaitForExit();
        }

        public void Dispose() { server.Dispose(); }
    }
}

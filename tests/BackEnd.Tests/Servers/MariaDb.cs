using System;
using System.Diagnostics;
using System.IO;

namespace BackEnd.Tests.Servers
{
    /// <summary>
    /// Debian's MariaDB server on 127.0.0.1 on a port of its own, with a data folder of its own, a
    /// database "telnerel" and a user "tester" (password "secret") that may do everything.
    /// </summary>
    public sealed class MariaDb : IDisposable
    {
        private readonly LocalServer server = new LocalServer();
        public int Port { get { return server.Port; } }

        public MariaDb()
        {
            string data = Path.Combine(server.Folder, "data");
            using (Process install = Process.Start(new ProcessStartInfo("mariadb-install-db",
                "--no-defaults --datadir=" + data + " --user=root --auth-root-authentication-method=normal --skip-test-db") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true }))
            {
                install.StandardOutput.ReadToEnd();
                install.WaitForExit();
            }
            File.WriteAllText(Path.Combine(server.Folder, "init.sql"),
                "CREATE DATABASE IF NOT EXISTS telnerel;\nCREATE USER IF NOT EXISTS 'tester'@'127.0.0.1' IDENTIFIED BY 'secret';\nGRANT ALL ON *.* TO 'tester'@'127.0.0.1';\n");
            server.Start("/usr/sbin/mariadbd", "--no-defaults --datadir=" + data + " --user=root --port={port} --bind-address=127.0.0.1 --socket={folder}/sock --pid-file={folder}/pid --skip-log-bin --init-file={folder}/init.sql");
        }

        public void Dispose() { server.Dispose(); }
    }
}

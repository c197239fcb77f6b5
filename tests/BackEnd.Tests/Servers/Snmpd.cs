using System;
using System.Diagnostics;
using System.IO;
using System.Threading;

namespace BackEnd.Tests.Servers
{
    /// <summary>
    /// Debian's snmpd on 127.0.0.1 on a UDP port of its own, playing the Tiger/TigerShark device:
    /// community "public" reads, "private" writes, and the device's RadioText, ActiveDataset and
    /// InputSource objects may be written; MPX status and deviation are read-only.
    /// </summary>
    public sealed class Snmpd : IDisposable
    {
        public const string RadioText = "1.3.6.1.4.1.27295.2.1.6.3.1.0";
        public const string ActiveDataset = "1.3.6.1.4.1.27295.2.1.3.9.0";
        public const string InputSource = "1.3.6.1.4.1.27295.2.1.1.2.0";
        public const string MPXStatus = "1.3.6.1.4.1.27295.2.1.5.27.0";
        public const string MPXDeviation = "1.3.6.1.4.1.27295.2.1.5.28.0";

        private readonly LocalServer server = new LocalServer();
        public int Port { get { return server.Port; } }

        public Snmpd()
        {
            File.WriteAllText(Path.Combine(server.Folder, "snmpd.conf"), string.Join("\n",
                "rocommunity public 127.0.0.1", "rwcommunity private 127.0.0.1",
                "override -rw ." + RadioText + " octet_str \"\"",
                "override -rw ." + ActiveDataset + " uinteger 1",
                "override -rw ." + InputSource + " uinteger 0",
                "override ." + MPXStatus + " uinteger 1",
                "override ." + MPXDeviation + " uinteger 750", ""));
            server.Start("/usr/sbin/snmpd", "-f -Lo -C -c {folder}/snmpd.conf udp:127.0.0.1:{port}", false);
            for (int i = 0; i < 50 && Get(MPXDeviation) == null; i++) Thread.Sleep(100);
        }

        /// <summary>The value snmpd holds for the object, as the net-snmp tools print it; null when it does not answer.</summary>
        public string Get(string oid)
        {
            using (Process get = Process.Start(new ProcessStartInfo("snmpget", "-Oqv -v2c -c public -t 0.3 -r 0 127.0.0.1:" + Port + " ." + oid)
                { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true }))
            {
                string value = get.StandardOutput.ReadToEnd().Trim();
                get.WaitForExit();
                return get.ExitCode == 0 ? value : null;
            }
        }

        public void Dispose() { server.Dispose(); }
    }
}

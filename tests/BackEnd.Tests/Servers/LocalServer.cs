using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace BackEnd.Tests.Servers
{
    /// <summary>
    /// A server program of the machine's started on 127.0.0.1 on a free port of its own, in a folder
    /// of its own, and stopped with the test.
    /// </summary>
    public sealed class LocalServer : IDisposable
    {
        private Process _process;
        public readonly int Port = FreePort();
        public readonly string Folder = Path.Combine(Path.GetTempPath(), "server" + Guid.NewGuid().ToString("N"));

        public LocalServer() { Directory.CreateDirectory(Folder); }

        /// <summary>The program's standard input.</summary>
        public StreamWriter Input { get { return _process.StandardInput; } }

        public static int FreePort()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return port;
        }

        /// <summary>Starts the program ({port} and {folder} in the arguments stand for this server's) and waits until its TCP port answers.</summary>
        public LocalServer Start(string program, string arguments, bool waitForTcp = true)
        {
            _process = Process.Start(new ProcessStartInfo(program, arguments.Replace("{port}", Port.ToString()).Replace("{folder}", Folder))
            {
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            });
            // Drained on threads of their own: Mono's asynchronous reads each hold a pool thread,
            // which the code under test needs.
            foreach (StreamReader output in new[] { _process.StandardOutput, _process.StandardError })
                new Thread(() => output.ReadToEnd()) { IsBackground = true }.Start();
            for (int i = 0; waitForTcp && i < 200; i++)
            {
                try { using (new TcpClient("127.0.0.1", Port)) break; }
                catch (SocketException) { Thread.Sleep(100); }
            }
            return this;
        }

        public void Dispose()
        {
            try { if (_process != null && !_process.HasExited) { _process.Kill(); _process.WaitForExit(5000); } } catch (InvalidOperationException) { }
            try { Directory.Delete(Folder, true); } catch (IOException) { } catch (UnauthorizedAccessException) { }
        }
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Threading;
using BackEnd.Tests.Servers;
using TelneRel.FTPVersionChecker;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    public class VersionCheckerTests
    {
        private const string VersionLine = "Setup_1.2.0.0.exe>1.2.0.0>20261201_1030";

        /// <summary>The folders a checker downloads into.</summary>
        private static string Folder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "update" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        /// <summary>Starts an asynchronous check and gives the result its completion reports.</summary>
        private static ENUM_CheckResult Completed(IVersionChecker checker, Func<bool> start)
        {
            ENUM_CheckResult result = ENUM_CheckResult.None;
            ManualResetEvent done = new ManualResetEvent(false);
            checker.CheckVersionCompleted += (sender, setup, version, r) => { result = r; done.Set(); };
            Assert.True(start());
            Assert.True(done.WaitOne(10000));
            return result;
        }

        [Fact]
        public void TheFtpCheckDownloadsANewerSetupAndReportsTheSameVersionOrAMissingFile()
        {
            using (LocalServer ftp = new LocalServer())
            {
                string remote = Path.Combine(ftp.Folder, "public", "App");
                Directory.CreateDirectory(remote);
                File.WriteAllText(Path.Combine(remote, "version.txt"), VersionLine);
                File.WriteAllText(Path.Combine(remote, "Setup_1.2.0.0.exe"), "setup bytes");
                ftp.Start("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p {port} -d {folder} -u updater -P secret");
                string temp = Folder(), local = Folder();
                FTPVersionChecker checker = new FTPVersionChecker("App")
                {
                    HostName = "127.0.0.1:" + ftp.Port,
                    Username = "updater",
                    Password = "secret",
                    FileVersionName = "version.txt",
                    TempFolder = temp,
                    LocalFolder = local
                };

                Assert.Equal(ENUM_CheckResult.Downloaded, checker.CheckVersion("1.1.0.0", new DateTime(2026, 1, 1)));
                Assert.Equal("setup bytes", File.ReadAllText(Path.Combine(local, "Setup_1.2.0.0.exe")));
                Assert.Equal(VersionLine, File.ReadAllText(Path.Combine(local, "version.txt")));

                Assert.Equal(ENUM_CheckResult.None, checker.CheckVersion("1.2.0.0", new DateTime(2026, 12, 1, 10, 30, 0)));
                Assert.Equal(ENUM_CheckResult.None, checker.CheckVersion("1.2.1.0", new DateTime(2026, 1, 1)));

                // A current version that is not a number ends the asynchronous check as failed.
                Assert.Equal(ENUM_CheckResult.Failed, Completed(checker, () => checker.CheckVersionAsynch("one.two", DateTime.MinValue)));
                Assert.IsType<FormatException>(checker.LastException);
                Assert.False(checker.IsBusy);

                checker.FileVersionName = "missing.txt";
                Assert.Equal(ENUM_CheckResult.Failed, checker.CheckVersion("1.1.0.0", new DateTime(2026, 1, 1)));
                Assert.IsType<FileNotFoundException>(checker.LastException);

                checker.FileVersionName = "version.txt";
                checker.Password = "wrong";
                Assert.Equal(ENUM_CheckResult.Failed, checker.CheckVersion("1.1.0.0", new DateTime(2026, 1, 1)));
                Assert.IsType<WebException>(checker.LastException);
            }
        }

        [Fact]
        public void TheHttpCheckDownloadsOnlyANewerVersion()
        {
            Dictionary<string, string> files = new Dictionary<string, string>
            {
                { "/public/App/version.txt", VersionLine },
                { "/public/App/Setup_1.2.0.0.exe", "setup bytes" }
            };
            int port = LocalServer.FreePort();
            using (HttpListener http = new HttpListener())
            {
                http.Prefixes.Add("http://127.0.0.1:" + port + "/");
                http.Start();
                new Thread(() =>
                {
                    while (http.IsListening)
                    {
                        HttpListenerContext context;
                        try { context = http.GetContext(); } catch (Exception) { return; }
                        string body;
                        context.Response.StatusCode = files.TryGetValue(context.Request.Url.AbsolutePath, out body) ? 200 : 404;
                        byte[] bytes = System.Text.Encoding.UTF8.GetBytes(body ?? "not found");
                        context.Response.ContentLength64 = bytes.Length;
                        if (context.Request.HttpMethod != "HEAD") context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                        context.Response.Close();
                    }
                }) { IsBackground = true }.Start();

                string local = Folder();
                HttpVersionChecker checker = new HttpVersionChecker("App") { HostName = "http://127.0.0.1:" + port, FileVersionName = "version.txt", TempFolder = Folder(), LocalFolder = local };

                Assert.Equal(ENUM_CheckResult.None, checker.CheckVersion("1.2.0.0", new DateTime(2026, 12, 1, 10, 30, 0)));
                Assert.Equal(ENUM_CheckResult.None, checker.CheckVersion("2.0.0.0", new DateTime(2026, 1, 1)));
                Assert.Equal(ENUM_CheckResult.None, checker.CheckVersion("1.2.1.0", new DateTime(2026, 1, 1)));
                Assert.False(File.Exists(Path.Combine(local, "Setup_1.2.0.0.exe")));
                Assert.Equal(ENUM_CheckResult.Downloaded, checker.CheckVersion("1.1.9.0", new DateTime(2026, 1, 1)));
                Assert.Equal("setup bytes", File.ReadAllText(Path.Combine(local, "Setup_1.2.0.0.exe")));
                Assert.Equal(ENUM_CheckResult.Failed, Completed(checker, () => checker.CheckVersionAsynch("one.two")));
                Assert.False(checker.IsBusy);
                http.Stop();
            }
        }
    }
}

using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Net;
using System.ServiceModel;
using System.Text;
using System.Threading;
using BackEnd.Tests.Servers;
using TelneRel;
using TelneRel.Data.DataSource;
using TelneRel.NTFS;
using TelneRel.WCF;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    public class ServicesTests
    {
        private static string TempFile(string name, string content)
        {
            string folder = Path.Combine(Path.GetTempPath(), "svc" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string file = Path.Combine(folder, name);
            File.WriteAllText(file, content);
            return file;
        }

        [Fact]
        public void AStreamWrittenBesideAFileIsReadBack()
        {
            string file = TempFile("song.mp3", "audio");
            Assert.False(Functions.IsStreamPresent(file, "cover"));
            Assert.True(Functions.PutToNtfsStream(file, "cover", Encoding.UTF8.GetBytes("first cover text")));
            Assert.True(Functions.PutToNtfsStream(file, "cover", Encoding.UTF8.GetBytes("a cover")));
            Assert.True(Functions.IsStreamPresent(file, "cover"));
            Assert.Equal("a cover", Functions.GetTextFromNtfsStream(file, "cover"));
            Assert.Equal("audio", File.ReadAllText(file));
            Assert.Null(Functions.GetByteFromNtfsStream(file, "lyrics"));
        }

        [Fact]
        public void TheSampleHostAnswersSoapAndRest()
        {
            int port = LocalServer.FreePort();
            Miaclasse host = new Miaclasse { Port = port };
            Assert.True(host.Start());
            string baseAddress = "http://localhost:" + port + "/Test/";
            ChannelFactory<c> soap = new ChannelFactory<c>(new BasicHttpBinding(), baseAddress + WCFHost<c, b>.SoapAddress);
            Assert.Equal("Test", soap.CreateChannel().Testc());

            // The REST operation of the sample throws: the endpoint answers with a server fault.
            WebException rest = Assert.Throws<WebException>(() => WebRequest.Create(baseAddress + WCFHost<c, b>.RestAddress + "/Testb").GetResponse());
            Assert.Equal(HttpStatusCode.InternalServerError, ((HttpWebResponse)rest.Response).StatusCode);
            soap.Close();
        }

        [Fact]
        public void CsvHtmlAndXmlFilesLoadAsTables()
        {
            InputCsv csv = new InputCsv(TempFile("a.csv", "code;title\n1;Blue\n2;Red")) { sSeparators = new[] { ";" } };
            Assert.True(csv.loadDataSource());
            DataTable table = csv.dsTables.Tables[0];
            Assert.Equal(new object[] { "2", "Red" }, table.Rows[2].ItemArray);

            InputHTMLTable html = new InputHTMLTable(TempFile("a.html",
                "<html><body><h1>Songs</h1><table border=\"1\">\n<tr><td>code</td><td>title</td></tr>\n<tr><td>1</td><td><b>Blue</b></td></tr>\n</table></body></html>"));
            Assert.True(html.loadDataSource());
            table = html.dsTables.Tables[0];
            Assert.Equal(2, table.Columns.Count);
            Assert.Equal(new object[] { "code", "title" }, table.Rows[0].ItemArray);
            Assert.Equal(new object[] { "1", "<b>Blue</b>" }, table.Rows[1].ItemArray);

            InputXml xml = new InputXml(TempFile("a.xml", "<songs><song><code>1</code><title>Blue</title></song><song><code>2</code><title>Red</title></song></songs>"));
            Assert.True(xml.loadDataSource());
            Assert.Equal(new[] { "Blue", "Red" }, xml.dsTables.Tables["song"].Rows.Cast<DataRow>().Select(r => (string)r["title"]));
            Assert.False(new InputXml(TempFile("b.xml", "<songs><song>")).loadDataSource());
        }

        [Fact]
        public void TheFileProcessorReportsAJobLongerThanItsStartupWaitCompletedWithItsOutput()
        {
            string output = Path.Combine(Path.GetDirectoryName(TempFile("x", "")), "out.txt");
            using (FileProcessor processor = new FileProcessor())
            using (ManualResetEvent done = new ManualResetEvent(false))
            {
                ProcessingResult? result = null;
                processor.FpCompletionReport += (res, ms) => { result = res; done.Set(); };
                processor.SizeCheckMsecStep = 200;
                processor.Initialize("/bin/sh", "-c \"echo working; sleep 3; echo done > '" + output + "'\"", output, CaptureOutputMode.ProcessEvents);
                Assert.True(processor.StartProcessing(), processor.LastError);
                Assert.True(done.WaitOne(20000));
                Assert.Equal(ProcessingResult.Completed, result);
                Assert.Equal("done\n", File.ReadAllText(output));
                Assert.Contains("working", processor.ProcessOutput);
            }
        }
    }
}

using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using System.ServiceModel.Web;
using System.Threading.Tasks;
using RESTfulAPITool;
using TelneRel.WCF;
using Xunit;

namespace BackEnd.Tests.RESTfulAPITool
{
    [ServiceContract]
    public interface ISongs
    {
        [OperationContract]
        [WebGet(UriTemplate = "/songs/{id}?from={from}")]
        string Song(string id, string from);

        [OperationContract]
        [WebInvoke(Method = "POST", UriTemplate = "/songs")]
        string Add(string song);
    }

    public class RestToolTests
    {
        [Fact]
        public void ReflectionManagerListsTheContractsOperations()
        {
            ReflectionManager test = new ReflectionManager("http://127.0.0.1:1");
            Assert.True(test.Load(typeof(b)));
            OperationDataContract testb = Assert.Single(test.Operations);
            Assert.Equal("Testb", testb.Operation);
            Assert.Equal("/Testb", testb.OriginalUriPath);
            Assert.Equal(HttpMethod.Get, testb.Method);

            ReflectionManager songs = new ReflectionManager("http://127.0.0.1:1");
            Assert.True(songs.Load(typeof(ISongs)));
            Assert.Equal(new[] { "/songs/{id}?from={from}", "/songs" }, songs.Operations.Select(o => o.OriginalUriPath).ToArray());
            Assert.Equal(new[] { HttpMethod.Get, HttpMethod.Post }, songs.Operations.Select(o => o.Method).ToArray());
            Assert.Equal(new[] { "id", "from" }, songs.Operations[0].Parameters.Keys.ToArray());

            Assert.False(new ReflectionManager("http://127.0.0.1:1").Load(typeof(string)));
        }

        [Fact]
        public void ACallReachesTheServiceWithItsParametersFilled()
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            HttpListener service = new HttpListener();
            service.Prefixes.Add("http://127.0.0.1:" + port + "/");
            service.Start();
            Task<string> request = Task.Run(() =>
            {
                HttpListenerContext context = service.GetContext();
                string url = context.Request.Url.PathAndQuery;
                byte[] reply = System.Text.Encoding.UTF8.GetBytes("<song id=\"42\"/>");
                context.Response.OutputStream.Write(reply, 0, reply.Length);
                context.Response.Close();
                return url;
            });

            ReflectionManager rm = new ReflectionManager("http://127.0.0.1:" + port);
            rm.Load(typeof(ISongs));
            OperationDataContract op = (OperationDataContract)rm.Operations[0].Clone();
            op.Parameters["id"] = "42";
            op.Parameters["from"] = "radio";
            op.Format = HttpFormat.Json;
            string url = rm.ToURL(op) + "&station=one";

            Assert.Equal("<song id=\"42\"/>", rm.Execute(op, url, null));
            Assert.Equal("/songs/42?from=radio&format=JSON&station=one", request.Result);
            service.Stop();
        }

        [Fact]
        public void TheWindowSettingsAndTheHistorySurviveSaveAndLoad()
        {
            string folder = Path.Combine(Path.GetTempPath(), "rest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            Type program = typeof(Settings).Assembly.GetType("RESTfulAPITool.Program");
            program.GetField("AppFolder").SetValue(null, folder);
            program.GetField("AppSettingsFile").SetValue(null, Path.Combine(folder, "tool.xml"));
            program.GetField("AppNameCaller").SetValue(null, "Caller");

            ReflectionManager rm = new ReflectionManager("http://127.0.0.1:1");
            rm.Load(typeof(ISongs));
            OperationDataContract op = (OperationDataContract)rm.Operations[0].Clone();
            op.Parameters["id"] = "7";
            op.Format = HttpFormat.Xml;
            RESTOperation call = new RESTOperation(op, rm.ToURL(op) + "&a=1", new Dictionary<string, string> { { "a", "1" } });
            Settings saved = new Settings { MainFormX = 12, MainFormY = 34, MainFormWidth = 640, MainFormHeight = 480, MainFormMaximized = true, DefaultHttpFormat = HttpFormat.Json };
            Assert.True(saved.Save());
            Assert.True(saved.SaveHistory(new List<RESTOperation> { call }));

            Settings loaded = new Settings();
            Assert.True(loaded.Load());
            Assert.Equal(new object[] { 12, 34, 640, 480, true, HttpFormat.Json },
                new object[] { loaded.MainFormX, loaded.MainFormY, loaded.MainFormWidth, loaded.MainFormHeight, loaded.MainFormMaximized, loaded.DefaultHttpFormat });
            RESTOperation back = Assert.Single(loaded.LoadHistory());
            Assert.Equal(0, back.CompareTo(call));
            Assert.Equal("7", back.Operation.Parameters["id"]);
            Directory.Delete(folder, true);
        }
    }
}

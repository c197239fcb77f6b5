using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using SHDumper;
using SHWatchFolder;
using SocialHubLibrary;
using Xunit;

namespace BackEnd.Tests.SocialHub
{
    public class HubTests : IDisposable
    {
        private readonly string _root = Path.Combine(Path.GetTempPath(), "hub" + Guid.NewGuid().ToString("N"));

        private string Folder(string name)
        {
            string path = Path.Combine(_root, name);
            Directory.CreateDirectory(path);
            return path;
        }

        public void Dispose()
        {
            if (Directory.Exists(_root)) Directory.Delete(_root, true);
        }

        private static void WaitFor(Func<bool> condition, Hub hub)
        {
            for (int i = 0; i < 100 && !condition(); i++)
            {
                hub.SourceDispatcher.Timer(false);
                Thread.Sleep(50);
            }
        }

        [Fact]
        public void AHubSavedAndLoadedKeepsItsPluginsSettingsAndLinks()
        {
            Hub hub = new Hub();
            WatchFolder source = new WatchFolder { Name = "inbox", FolderPath = Folder("in"), FolderPathSearchPattern = "*.txt|*.mp3", Interval = 5, Color = Color.Red };
            FileWriter lines = new FileWriter { Name = "lines", TargetDir = Folder("lines"), FileExtension = ".log" };
            FileWriter cg = new FileWriter { Name = "cg", TargetDir = Folder("cg"), CGFormat = true, CodePageEnconding = 65001 };
            hub.AddSource(source);
            hub.AddTarget(lines);
            hub.AddTarget(cg);
            Cross cross = new Cross { Source = source, IsAutomatic = true };
            cross.Targets.Add(lines);
            cross.Targets.Add(cg);
            hub.AddCross(cross);

            XmlDocument doc = new XmlDocument();
            doc.AppendChild(new HubXmlSettings { Value = hub }.Get(doc, "SocialHub"));
            Hub loaded = new Hub();
            Assert.True(new HubXmlSettings { Value = loaded }.Set(doc.DocumentElement));

            WatchFolder src = Assert.IsType<WatchFolder>(Assert.Single(loaded.Sources));
            Assert.Equal(source.Guid.Value, src.Guid.Value);
            Assert.Equal("inbox", src.Name);
            Assert.Equal(source.FolderPath, src.FolderPath);
            Assert.Equal("*.txt|*.mp3", src.FolderPathSearchPattern);
            Assert.Equal(5, src.Interval);
            Assert.Equal(Color.Red.ToArgb(), src.Color.ToArgb());
            FileWriter cgBack = loaded.Targets.OfType<FileWriter>().Single(t => t.Name == "cg");
            Assert.True(cgBack.CGFormat);
            Assert.Equal(65001, cgBack.CodePageEnconding);
            Assert.Equal(".log", loaded.Targets.OfType<FileWriter>().Single(t => t.Name == "lines").FileExtension);

            Cross back = Assert.Single(loaded.Crosses);
            Assert.Equal(cross.Guid.Value, back.Guid.Value);
            Assert.True(back.IsAutomatic);
            Assert.Same(src, back.Source);
            Assert.Equal(loaded.Targets, back.Targets);
        }

        [Fact]
        public void AnAutomaticCrossDeliversAtOnceAndAManualCrossOnlyWhenSentByHand()
        {
            Hub hub = new Hub();
            WatchFolder source = new WatchFolder { FolderPath = Folder("in") };
            FileWriter first = new FileWriter { TargetDir = Folder("first") };
            FileWriter second = new FileWriter { TargetDir = Folder("second") };
            FileWriter byHand = new FileWriter { TargetDir = Folder("byhand") };
            hub.AddSource(source);
            hub.AddTarget(first);
            hub.AddTarget(second);
            hub.AddTarget(byHand);
            Cross automatic = new Cross { Source = source, IsAutomatic = true };
            automatic.Targets.AddRange(new[] { first, second });
            Cross manual = new Cross { Source = source };
            manual.Targets.Add(byHand);
            hub.AddCross(automatic);
            hub.AddCross(manual);
            int arrived = 0;
            hub.OnMessageArrived += (s, m) => arrived++;

            File.WriteAllText(Path.Combine(source.FolderPath, "news.txt"), "hello hub");
            source.Start();
            WaitFor(() => second.Sent.Count > 0, hub);

            IMessage message = Assert.Single(source.Incoming);
            Assert.Equal(1, arrived);
            Assert.Equal("hello hub", message.Body);
            Assert.Equal(1, first.Sent.Count);
            Assert.Equal(1, second.Sent.Count);
            Assert.Contains("hello hub", File.ReadAllText(Directory.GetFiles(first.TargetDir).Single()));
            Assert.Empty(byHand.Sent);
            Assert.Empty(Directory.GetFiles(byHand.TargetDir));

            Assert.Equal(1, manual.Send(message));
            Assert.Equal(1, byHand.Sent.Count);
            Assert.Contains("hello hub", File.ReadAllText(Directory.GetFiles(byHand.TargetDir).Single()));
        }

        [Fact]
        public void RemovingASourceTakesItsCrossesAndRemovingATargetLeavesTheCrosses()
        {
            Hub hub = new Hub();
            WatchFolder source = new WatchFolder { FolderPath = Folder("in") };
            FileWriter target = new FileWriter { TargetDir = Folder("out") };
            hub.AddSource(source);
            hub.AddTarget(target);
            Cross cross = new Cross { Source = source };
            cross.Targets.Add(target);
            hub.AddCross(cross);

            hub.RemoveTarget(target);
            Assert.Same(cross, Assert.Single(hub.Crosses));
            Assert.Empty(cross.Targets);

            hub.RemoveSource(source);
            Assert.Empty(hub.Crosses);
            Assert.Empty(hub.Sources);
        }
    }
}

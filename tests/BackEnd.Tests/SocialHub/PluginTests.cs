using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using SortOrder = System.Windows.Forms.SortOrder;
using Application = System.Windows.Forms.Application;
using SHDumper;
using SHDumperFolder;
using SHMultiDumper;
using SHSingleDumper;
using SHWatchFolder;
using SocialHubLibrary;
using Xunit;

namespace BackEnd.Tests.SocialHub
{
    /// <summary>The hub driving the real plugins: WatchFolder's messages and what each file target writes.</summary>
    public class PluginTests : IDisposable
    {
        private readonly string _root = Path.Combine(Path.GetTempPath(), "plugins" + Guid.NewGuid().ToString("N"));
        private readonly Hub _hub = new Hub();
        private readonly WatchFolder _source = new WatchFolder();

        public PluginTests()
        {
            _source.FolderPath = Folder("in");
            _hub.AddSource(_source);
        }

        public void Dispose()
        {
            if (Directory.Exists(_root)) Directory.Delete(_root, true);
        }

        private string Folder(string name)
        {
            string path = Path.Combine(_root, name);
            Directory.CreateDirectory(path);
            return path;
        }

        private static Message Msg(string sender, string body, string id = null)
        {
            return new Message { Id = id, Sender = sender, Body = body, ReceivedDatetime = new DateTime(2030, 1, 7, 9, 45, 0) };
        }

        /// <summary>Links the target to the source by a hand-sent cross and sends each message through the hub.</summary>
        private T Send<T>(T target, params IMessage[] messages) where T : ITarget
        {
            _hub.AddTarget(target);
            Cross cross = new Cross { Source = _source };
            cross.Targets.Add(target);
            _hub.AddCross(cross);
            foreach (IMessage m in messages)
                Assert.Equal(1, cross.Send(m));
            return target;
        }

        [Fact]
        public void WatchFolderTurnsANewTextFileIntoAMessageOnce()
        {
            int arrived = 0;
            _hub.OnMessageArrived += (s, m) => arrived++;
            _source.Start();
            for (int i = 0; i < 10; i++) { _hub.SourceDispatcher.Timer(true); Thread.Sleep(20); }

            File.WriteAllText(Path.Combine(_source.FolderPath, "news.txt"), "breaking");
            for (int i = 0; i < 60 && arrived == 0; i++) { _hub.SourceDispatcher.Timer(true); Thread.Sleep(50); }
            for (int i = 0; i < 10; i++) { _hub.SourceDispatcher.Timer(true); Thread.Sleep(50); }

            Assert.Equal(1, arrived);
            IMessage message = Assert.Single(_source.Incoming);
            Assert.Equal("news", message.Sender);
            Assert.Equal("breaking", message.Body);

            // A file still held by its writer can't be read yet: it is read once the writer lets it go.
            using (StreamWriter writer = new StreamWriter(new FileStream(Path.Combine(_source.FolderPath, "late.txt"), FileMode.Create, FileAccess.Write, FileShare.None)))
            {
                writer.Write("later");
                writer.Flush();
                for (int i = 0; i < 10; i++) { _hub.SourceDispatcher.Timer(true); Thread.Sleep(50); }
            }
            for (int i = 0; i < 60 && arrived == 1; i++) { _hub.SourceDispatcher.Timer(true); Thread.Sleep(50); }
            Assert.Equal("later", _source.Incoming.Last().Body);
        }

        [Fact]
        public void FileWriterAppendsALinePerMessageOrKeepsTheLastAsCGText()
        {
            FileWriter lines = Send(new FileWriter { TargetDir = Folder("lines") }, Msg("ann", "first", "a"), Msg("bob", "second", "a"));
            FileWriter cg = Send(new FileWriter { TargetDir = Folder("cg"), CGFormat = true }, Msg("ann", "first", "a"), Msg("bob", "second", "a"));

            string sep = Application.CurrentCulture.DateTimeFormat.DateSeparator;
            Assert.Equal(new[] { "07" + sep + "01" + sep + "30,09:45:00,first", "07" + sep + "01" + sep + "30,09:45:00,second" },
                File.ReadAllLines(Path.Combine(lines.TargetDir, "a.txt")));
            Assert.Equal("<text>second</text>", File.ReadAllText(Path.Combine(cg.TargetDir, "a.txt")));
            Assert.Equal(2, cg.Sent.Count);
        }

        [Fact]
        public void DumperFolderWritesXmlAndImageAndWithdrawsThem()
        {
            Message message = Msg("ann", "with picture", "42");
            message.Picture = new Bitmap(8, 8);
            DumperFolder dumper = Send(new DumperFolder { TargetDir = Folder("dump") }, message);

            string xml = Path.Combine(dumper.TargetDir, "WATCHFOLDER_42.xml");
            string xmlText = File.ReadAllText(xml);
            Assert.Contains("<Name>ann</Name>", xmlText);
            Assert.Contains("<Message>with picture</Message>", xmlText);
            Assert.Contains("<ReceivedDate>07/01/2030_09:45:00</ReceivedDate>", xmlText);
            Assert.Contains("WATCHFOLDER_42.jpg</ImagePath>", xmlText);
            Assert.True(File.Exists(Path.Combine(dumper.TargetDir, "WATCHFOLDER_42.jpg")));

            Assert.True(dumper.WithdrawsMessage());
            Assert.Empty(Directory.GetFiles(dumper.TargetDir));

            // A file whose name only starts with the command is not the source's and stays.
            string other = Path.Combine(dumper.TargetDir, "WATCHFOLDER list.txt");
            File.WriteAllText(other, "kept");
            Assert.True(dumper.WithdrawsMessage());
            Assert.True(File.Exists(other));
        }

        [Fact]
        public void MultiDumperKeepsTheLastLinesUpToItsLimitInItsOrder()
        {
            // The file is read back in the code page it is written in (1252), so "città" stays as it is.
            IMessage[] three = { Msg("a", "one"), Msg("b", "città"), Msg("c", "three") };
            MultiDumper ascending = Send(new MultiDumper { Name = "asc", TargetDir = Folder("asc"), CGFormat = true, Limit = 2, TimeStampOrder = SortOrder.Ascending }, three);
            MultiDumper descending = Send(new MultiDumper { Name = "desc", TargetDir = Folder("desc"), CGFormat = true, Limit = 2, TimeStampOrder = SortOrder.Descending }, three);
            MultiDumper unordered = Send(new MultiDumper { Name = "none", TargetDir = Folder("none"), CGFormat = true, Limit = 2 }, three);
            MultiDumper plain = Send(new MultiDumper { Name = "plain", TargetDir = Folder("plain"), Limit = 2 }, three);

            Encoding latin = Encoding.GetEncoding(1252);
            Assert.Equal(new[] { "<text>b<br>città</text>", "<text>c<br>three</text>" }, File.ReadAllLines(Path.Combine(ascending.TargetDir, "asc.txt"), latin));
            Assert.Equal(new[] { "<text>c<br>three</text>", "<text>b<br>città</text>" }, File.ReadAllLines(Path.Combine(descending.TargetDir, "desc.txt"), latin));
            // With no order chosen, lines are added at the end.
            Assert.Equal(new[] { "<text>b<br>città</text>", "<text>c<br>three</text>" }, File.ReadAllLines(Path.Combine(unordered.TargetDir, "none.txt"), latin));
            // Without the CG format each line holds the sender and the body.
            Assert.Equal(new[] { "b - città", "c - three" }, File.ReadAllLines(Path.Combine(plain.TargetDir, "plain.txt"), latin));
        }

        [Fact]
        public void SingleDumperKeepsOnlyTheLastMessage()
        {
            SingleDumper single = Send(new SingleDumper { Name = "last", TargetDir = Folder("single") }, Msg("ann", "first"), Msg("bob", "second"));

            Assert.Equal(new[] { "bob", "second" }, File.ReadAllLines(Path.Combine(single.TargetDir, "last.txt")));
        }
    }
}

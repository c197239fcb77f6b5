using System.Drawing;
using SocialHubLibrary;
using Xunit;

namespace BackEnd.Tests.SocialHub
{
    public class SourceDispatcherTests
    {
        /// <summary>A source that only counts the turns it is given.</summary>
        private class CountingSource : AbstractSource
        {
            public int Turns;
            public override string Name { get; set; }
            public override Color Color { get; set; }
            public override Image Avatar { get; set; }
            public override string TcpCommand { get; set; }
            public override int Match(string url) { return 0; }
            public override string ToDisplay() { return Name; }
            public override bool Start() { return true; }
            public override bool Stop() { return true; }
            public override string GetKey() { return "Counting"; }
            public override void Reset() { }
            public override void Timer(bool bForceTimer) { Turns++; }
        }

        [Fact]
        public void SourcesOfOneTypeTakeTurnsAndATurnWaitsForADownloadToEnd()
        {
            SourceDispatcher dispatcher = new SourceDispatcher();
            CountingSource a = new CountingSource(), b = new CountingSource();
            dispatcher.Add(a);
            dispatcher.Add(b);
            dispatcher.Add(a);

            dispatcher.Timer(false);
            Assert.Equal(new[] { 1, 0 }, new[] { a.Turns, b.Turns });
            dispatcher.Timer(false);
            Assert.Equal(new[] { 1, 1 }, new[] { a.Turns, b.Turns });

            b.IsDownloading = true;
            dispatcher.Timer(false);
            Assert.Equal(new[] { 1, 1 }, new[] { a.Turns, b.Turns });
            b.IsDownloading = false;
            dispatcher.Timer(false);
            dispatcher.Timer(false);
            Assert.Equal(new[] { 2, 2 }, new[] { a.Turns, b.Turns });

            dispatcher.Remove(b);
            dispatcher.Timer(false);
            dispatcher.Timer(false);
            Assert.Equal(new[] { 4, 2 }, new[] { a.Turns, b.Turns });
        }
    }
}

using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using BackEnd.Tests.Servers;
using OpenWeatherMapWrapper;
using SHDumper;
using SHOpenWeatherMap;
using SHRss;
using SHSingleDumper;
using Xunit;

namespace BackEnd.Tests.SocialHub
{
    public class OnlineSourceTests
    {
        private static string Feed(int port, params string[] titles)
        {
            return "<?xml version=\"1.0\"?><rss version=\"2.0\"><channel><title>News</title><link>http://127.0.0.1/</link><description>news</description>"
                + string.Concat(titles.Select(t => "<item><title>" + t + "</title><description>About " + t + "</description><pubDate>Tue, 15 Dec 2026 10:00:00 GMT</pubDate>"
                    + (t == "Storm" ? "<enclosure url=\"http://127.0.0.1:" + port + "/storm.png\" type=\"image/png\" length=\"100\"/>" : "") + "</item>"))
                + "</channel></rss>";
        }

        [Fact]
        public void NewFeedItemsBecomeMessagesOnce()
        {
            using (LocalServer web = new LocalServer())
            {
                using (Bitmap picture = new Bitmap(8, 6)) picture.Save(Path.Combine(web.Folder, "storm.png"), ImageFormat.Png);
                File.WriteAllText(Path.Combine(web.Folder, "feed.xml"), Feed(web.Port, "Storm", "Match", "Concert"));
                web.Start("/usr/bin/python3", "-m http.server {port} --bind 127.0.0.1 --directory {folder}");
                FileWriter target = new FileWriter { TargetDir = Directory.CreateDirectory(Path.Combine(web.Folder, "out")).FullName };
                using (HubCross hub = new HubCross(new Rss { Url = "http://127.0.0.1:" + web.Port + "/feed.xml", Interval = 1 }, target))
                {
                    hub.RunUntil(() => target.Sent.Count >= 3);
                    Assert.Equal(new[] { "Storm", "Match", "Concert" }, target.Sent.Select(m => m.Sender));
                    Assert.Equal("About Storm", target.Sent[0].Body);
                    Assert.Equal(new Size(8, 6), target.Sent[0].Picture.Size);
                    Assert.Null(target.Sent[1].Picture);

                    File.WriteAllText(Path.Combine(web.Folder, "feed.xml"), Feed(web.Port, "Election", "Storm", "Match", "Concert"));
                    hub.RunUntil(() => target.Sent.Count >= 4);
                    // Two more readings of the same feed raise nothing.
                    DateTime later = DateTime.Now.AddSeconds(2.5);
                    hub.RunUntil(() => DateTime.Now > later);
                    Assert.Equal(new[] { "Storm", "Match", "Concert", "Election" }, target.Sent.Select(m => m.Sender));
                }
            }
        }

        [Fact]
        public void AnAtomEntryWithOnlyAnUpdatedDateKeepsThatDate()
        {
            using (LocalServer web = new LocalServer())
            {
                File.WriteAllText(Path.Combine(web.Folder, "atom.xml"), "<?xml version=\"1.0\"?><feed xmlns=\"http://www.w3.org/2005/Atom\"><title>News</title><id>urn:news</id>"
                    + "<updated>2026-12-15T10:00:00Z</updated><entry><title>Storm</title><id>urn:storm</id><updated>2026-12-14T08:30:00Z</updated><summary>About Storm</summary></entry></feed>");
                web.Start("/usr/bin/python3", "-m http.server {port} --bind 127.0.0.1 --directory {folder}");
                FileWriter target = new FileWriter { TargetDir = Directory.CreateDirectory(Path.Combine(web.Folder, "out")).FullName };
                using (HubCross hub = new HubCross(new Rss { Url = "http://127.0.0.1:" + web.Port + "/atom.xml", Interval = 1 }, target))
                    hub.RunUntil(() => target.Sent.Count >= 1);
                Assert.Equal("About Storm", target.Sent[0].Body);
                Assert.Equal(new DateTime(2026, 12, 14, 8, 30, 0), target.Sent[0].ReceivedDatetime);
            }
        }

        [Fact]
        public void TheWeatherOfEachCityIsTheServicesAnswerInTheChosenFormatAndUnits()
        {
            using (LocalServer service = new LocalServer())
            {
                service.Start("/usr/bin/python3", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "OpenWeatherMapService", "server.py") + " --port {port}");
                OpenWeatherMap.OpenWeatherMapClient.BaseAddress = "http://127.0.0.1:" + service.Port + "/data/2.5/";
                SingleDumper target = new SingleDumper { TargetDir = service.Folder };
                SHOpenWeatherMap.OpenWeatherMap weather = new SHOpenWeatherMap.OpenWeatherMap
                {
                    MessageFormat = "{city}: {temperature} ({min}/{max}), {description}, {humidity}, {pressure}",
                    Metric = MetricDegrees.Imperial,
                    Language = Language.IT,
                    Interval = 1
                };
                weather.Cities.AddRange(new[] { 3169070, 2643743 });
                using (HubCross hub = new HubCross(weather, target))
                    hub.RunUntil(() => target.Sent.Count >= 2);

                Assert.Equal(new[] { "Rome", "London" }, target.Sent.Select(m => m.Sender));
                // 288.15 K is 59 °F.
                Assert.Equal("Rome: +59°F (+54°F/+64°F), cielo sereno, 62%, 1016hPa", target.Sent[0].Body);
                Assert.Equal("London: +47°F (+45°F/+49°F), pioggia leggera, 81%, 1009hPa", target.Sent[1].Body);
            }

            // A city list row that does not convert is left out, and the rows after it are read.
            SocialHubLibrary.OpenWeatherMapCountryCities cities = new SocialHubLibrary.OpenWeatherMapCountryCities("id\tnm\tlat\tlon\tcountryCode\n1\tNowhere\tnorth\t12.48\tIT\n3169070\tRome\t41.89\t12.48\tIT\n");
            Assert.Equal("Rome", cities.Single().Name);
        }
    }
}

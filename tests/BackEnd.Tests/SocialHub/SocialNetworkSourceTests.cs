using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using BackEnd.Tests.Servers;
using SHMultiDumper;
using Xunit;

namespace BackEnd.Tests.SocialHub
{
    /// <summary>The Flickr, Facebook and X sources against the stand-in of the three APIs (stubs/SocialApi).</summary>
    public class SocialNetworkSourceTests
    {
        private const string Users = "\"users\": [{\"email\": \"ann@example.org\", \"password\": \"secret\"}]";

        /// <summary>The stand-in, answering from the data in its folder, with a picture there.</summary>
        private static LocalServer SocialApi(string data)
        {
            LocalServer api = new LocalServer();
            using (Bitmap picture = new Bitmap(8, 6)) picture.Save(Path.Combine(api.Folder, "beach.png"), ImageFormat.Png);
            File.WriteAllText(Path.Combine(api.Folder, "posts.json"), "{" + Users + ", " + data + "}");
            return api.Start("/usr/bin/python3", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SocialApi", "server.py") + " --port {port} --data {folder}/posts.json");
        }

        private static void RunFor(HubCross hub, double seconds)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            hub.RunUntil(() => DateTime.Now > end);
        }

        private static string Taken(double minutesAgo)
        {
            return DateTime.Now.AddMinutes(-minutesAgo).ToString("yyyy-MM-dd HH:mm:ss");
        }

        private static string FlickrPhoto(string id, string tags, double minutesAgo)
        {
            return "{\"id\": \"" + id + "\", \"owner\": \"owner" + id + "\", \"title\": \"Photo " + id + "\", \"tags\": [" + tags + "], \"taken\": \"" + Taken(minutesAgo) + "\", \"image\": \"beach.png\"}";
        }

        [Fact]
        public void FlickrPhotosWithTheTagBecomeMessagesOnceAndAWrongPasswordFails()
        {
            string photos = FlickrPhoto("1", "\"sea\"", 60) + ", " + FlickrPhoto("2", "\"sun\", \"sea\"", 30) + ", " + FlickrPhoto("3", "\"city\"", 20);
            using (LocalServer api = SocialApi("\"flickr\": [" + photos + "]"))
            {
                FlickrNet.Flickr.BaseAddress = "http://127.0.0.1:" + api.Port + "/";
                Assert.False(new SHFlickr.Flickr { Email = "ann@example.org", Password = "wrong" }.Login(false));

                MultiDumper target = new MultiDumper { TargetDir = api.Folder, CGFormat = true };
                using (HubCross hub = new HubCross(new SHFlickr.Flickr { Email = "ann@example.org", Password = "secret", Tags = "#sea", Interval = 1 }, target))
                {
                    hub.RunUntil(() => target.Sent.Count >= 2);
                    File.WriteAllText(Path.Combine(api.Folder, "posts.json"), "{" + Users + ", \"flickr\": [" + photos + ", " + FlickrPhoto("4", "\"sea\"", 0) + "]}");
                    hub.RunUntil(() => target.Sent.Count >= 3);
                    RunFor(hub, 2.5);
                }
                Assert.Equal(new[] { "Photo 1", "Photo 2", "Photo 4" }, target.Sent.Select(m => m.Body));
                Assert.Equal("owner1", target.Sent[0].Sender);
                Assert.Equal(new Size(8, 6), target.Sent[0].Picture.Size);
            }
        }

        private static string Tweet(int id, string text, string user, double minutesAgo, bool photo = false)
        {
            return "{\"id\": " + id + ", \"created\": \"" + DateTime.UtcNow.AddMinutes(-minutesAgo).ToString("yyyy-MM-ddTHH:mm:ssZ") + "\", \"text\": \"" + text
                + "\", \"user\": {\"id\": " + id + ", \"name\": \"" + user + "\", \"screen_name\": \"" + user.ToLowerInvariant() + "\"}" + (photo ? ", \"image\": \"beach.png\"" : "") + "}";
        }

        [Fact]
        public void PostsWithTheHashtagOrMentionBecomeMessagesOnceWithoutTheTagsWhenAsked()
        {
            string tweets = Tweet(5001, "Great show tonight #radio", "Ann", 60, true) + ", " + Tweet(5002, "@djann play something blue", "Bob", 30) + ", " + Tweet(5003, "Nothing to see here", "Cy", 20);
            using (LocalServer api = SocialApi("\"twitter\": [" + tweets + "]"))
            {
                Twitterizer.TwitterApi.BaseAddress = "http://127.0.0.1:" + api.Port + "/";
                Assert.False(new SHTwitter.X { Email = "ann@example.org", Password = "wrong" }.Login(false));

                MultiDumper target = new MultiDumper { TargetDir = api.Folder, CGFormat = true };
                SHTwitter.X source = new SHTwitter.X { Email = "ann@example.org", Password = "secret", HashTag = "#radio", Mention = "@djann", Interval = 1,
                    SenderName = TwitterWrapper.EnumTwitterUser.ScreenName, DeleteTag = true };
                using (HubCross hub = new HubCross(source, target))
                {
                    hub.RunUntil(() => target.Sent.Count >= 2);
                    File.WriteAllText(Path.Combine(api.Folder, "posts.json"), "{" + Users + ", \"twitter\": [" + tweets + ", " + Tweet(5004, "#radio news at nine", "Dee", 0) + "]}");
                    hub.RunUntil(() => target.Sent.Count >= 3);
                    RunFor(hub, 2.5);
                }
                Assert.Equal(new[] { "@ann", "@bob", "@dee" }, target.Sent.Select(m => m.Sender));
                Assert.Equal(new[] { "Great show tonight", "play something blue", "news at nine" }, target.Sent.Select(m => m.Body));
                Assert.Equal(new Size(8, 6), target.Sent[0].Picture.Size);
            }
        }

        private static string Post(string id, string from, string message, double minutesAgo, bool photo = false)
        {
            return "{\"id\": \"" + id + "\", \"from\": {\"id\": \"" + from.Length + "\", \"name\": \"" + from + "\"}, \"created_time\": \"" + DateTime.UtcNow.AddMinutes(-minutesAgo).ToString("yyyy-MM-ddTHH:mm:ss") + "+0000\", \"message\": \""
                + message + "\"" + (photo ? ", \"image\": \"beach.png\"" : "") + "}";
        }

        [Fact]
        public void WallAndFanPagePostsOfTheLastDaysBecomeMessagesOnce()
        {
            string wall = Post("1_1", "Ann", "Hello from the beach", 60, true) + ", " + Post("1_2", "Bob", "Concert at eight", 30) + ", " + Post("1_3", "Cy", "Old news", 3 * 24 * 60);
            string pages = "\"pages\": [{\"id\": \"900\", \"name\": \"Radio Page\", \"feed\": [" + Post("900_1", "Radio Page", "New schedule is out", 10) + "]}]";
            using (LocalServer api = SocialApi("\"facebook\": {\"feed\": [" + wall + "], \"home\": [], " + pages + "}"))
            {
                global::Facebook.FacebookClient.BaseAddress = "http://127.0.0.1:" + api.Port + "/";
                Assert.False(new SHFacebook.Facebook { Email = "ann@example.org", Password = "wrong" }.Login(false));

                MultiDumper target = new MultiDumper { TargetDir = api.Folder, CGFormat = true };
                using (HubCross hub = new HubCross(new SHFacebook.Facebook { Email = "ann@example.org", Password = "secret", Interval = 1 }, target))
                {
                    hub.RunUntil(() => target.Sent.Count >= 2);
                    File.WriteAllText(Path.Combine(api.Folder, "posts.json"), "{" + Users + ", \"facebook\": {\"feed\": [" + wall + ", " + Post("1_4", "Dee", "Traffic news", 0) + "], \"home\": [], " + pages + "}}");
                    hub.RunUntil(() => target.Sent.Count >= 3);
                    RunFor(hub, 2.5);
                }
                Assert.Equal(new[] { "Hello from the beach", "Concert at eight", "Traffic news" }, target.Sent.Select(m => m.Body));
                Assert.Equal("Ann", target.Sent[0].Sender);
                Assert.Equal(new Size(8, 6), target.Sent[0].Picture.Size);

                MultiDumper page = new MultiDumper { TargetDir = api.Folder, CGFormat = true };
                using (HubCross hub = new HubCross(new SHFacebook.Facebook { Email = "ann@example.org", Password = "secret", Interval = 1, FanPageMode = true, FanPageName = "radio page" }, page))
                    hub.RunUntil(() => page.Sent.Count >= 1);
                Assert.Equal("New schedule is out", Assert.Single(page.Sent).Body);
            }
        }
    }
}

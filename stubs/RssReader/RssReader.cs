// Stands in for the RssReader library, which no registry serves: the members RssReaderWrapper
// calls. Feeds are read over HTTP and parsed by the served CodeHollow.FeedReader, which tells RSS
// 2.0, RDF (RSS 1.0) and Atom apart by itself. An Atom entry with no <published> is dated by its <updated>.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using System.Xml.Linq;
using CodeHollow.FeedReader;

namespace RssReader
{
    /// <summary>Reads a feed and keeps its entries within the limits set.</summary>
    public class RssReader
    {
        /// <summary>The most entries read from the feed document, in its order.</summary>
        public int RssFeedLimit { get; set; } = 100;

        /// <summary>The most of those entries handed on, after the date limit.</summary>
        public int RssItemLimit { get; set; } = 100;

        /// <summary>Entries dated before this are left out; entries with no date are kept.</summary>
        public DateTime SinceLimit { get; set; } = DateTime.MinValue;

        /// <summary>The feed is RDF (RSS 1.0). The parser recognises the format on its own.</summary>
        public bool RdfMode { get; set; }

        /// <summary>The feed at url; a feed whose Items are null when it can't be read.</summary>
        public RssFeed Retrieve(string url)
        {
            try
            {
                string text;
                using (WebClient client = new WebClient { Encoding = System.Text.Encoding.UTF8 })
                    text = client.DownloadString(url);
                Feed feed = FeedReader.ReadFromString(text);
                List<RssItem> items = feed.Items.Take(RssFeedLimit)
                    .Select(i => new RssItem(i.Title, i.Description ?? i.Content, i.PublishingDate ?? (i.SpecificItem as CodeHollow.FeedReader.Feeds.AtomFeedItem)?.UpdatedDate ?? DateTime.MinValue, i.SpecificItem.Element))
                    .Where(i => i.Date == DateTime.MinValue || i.Date >= SinceLimit)
                    .Take(RssItemLimit).ToList();
                return new RssFeed(items);
            }
            catch (Exception)
            {
                return new RssFeed(null);
            }
        }

        /// <summary>Reads the feed on a worker thread and hands it, with state, to callback.</summary>
        public void RetrieveAsync(string url, Action<RssFeed, object> callback, object state)
        {
            Task.Run(() => callback(Retrieve(url), state));
        }
    }

    public class RssFeed
    {
        internal RssFeed(List<RssItem> items) { Items = items; }

        public List<RssItem> Items { get; private set; }
    }

    public class RssItem
    {
        private readonly XElement element;

        internal RssItem(string title, string description, DateTime date, XElement element)
        {
            Title = title;
            Description = description;
            Date = date;
            this.element = element;
        }

        public string Title { get; private set; }
        public string Description { get; private set; }
        public DateTime Date { get; private set; }

        /// <summary>An entry with neither title nor description.</summary>
        public bool IsNull()
        {
            return string.IsNullOrEmpty(Title) && string.IsNullOrEmpty(Description);
        }

        /// <summary>
        /// The entry's largest picture: among its image enclosures and media contents and
        /// thumbnails, the widest one (an enclosure counts first); null when it has none or it
        /// can't be loaded.
        /// </summary>
        public Image GetBigImage()
        {
            if (element == null) return null;
            string url = element.Descendants()
                .Where(e => (e.Name.LocalName == "enclosure" && ((string)e.Attribute("type") ?? "").StartsWith("image/"))
                         || e.Name.LocalName == "content" && ((string)e.Attribute("medium") == "image" || ((string)e.Attribute("type") ?? "").StartsWith("image/"))
                         || e.Name.LocalName == "thumbnail")
                .OrderByDescending(e => e.Name.LocalName == "enclosure" ? int.MaxValue : (int?)e.Attribute("width") ?? 0)
                .Select(e => (string)e.Attribute("url")).FirstOrDefault(u => !string.IsNullOrEmpty(u));
            if (url == null) return null;
            try
            {
                using (WebClient client = new WebClient())
                using (MemoryStream data = new MemoryStream(client.DownloadData(url)))
                    return new Bitmap(Image.FromStream(data));
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}

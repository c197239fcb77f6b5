/*
 * Wraps an RssReader.RssReader for callers that want this namespace's RssItem objects. Initialize
 * creates and configures the reader and stores the URL. GetRss then fetches synchronously, while
 * GetRssAsync passes the caller's delegate through as state so that RssFeedCallback can convert
 * the feed later. Both paths use GetRssItems, and calls made before Initialize or after Dispose
 * clears the URL fetch nothing.
 */
using System;
using System.Collections.Generic;
using TelneRel.Functions.SystemInfo;
using RssReader;

namespace RssReaderWrapper {
	public class Wrapper : IDisposable {

		private RssReader.RssReader reader;
		public bool IsInitialized {
			get { return _isInitialized; }
		}
		private bool _isInitialized = false;

		public delegate void RssItemCallback(List<RssItem> items);
		public string Url {
			get { return _url; }
		}
		private string _url;

		
		public Wrapper() {
			_url = string.Empty;
		}

		/// <summary>
		/// The flag is cleared first and set only after the new reader is configured; calling again
		/// replaces both the reader and the URL.
		/// </summary>
		public bool Initialize(string url, int iRssFeedLimit, int iRssItemLimit) {
			
			_isInitialized = false;
			_url = url;
			reader = new RssReader.RssReader();
			reader.RssFeedLimit = iRssFeedLimit;
			reader.RssItemLimit = iRssItemLimit;
			_isInitialized = true;
			return _isInitialized;
		}
		public void Dispose() {
			_url = string.Empty;
		}
		/// <summary>
		/// Returns false without fetching when not initialized or the URL is empty; true only means
		/// the request was started.
		/// </summary>
		public bool GetRssAsync(DateTime dtFrom, bool bRDF, RssItemCallback callback) {

			if (!_isInitialized) return false;
			if (reader == null) return false;
			if (string.IsNullOrEmpty(_url)) return false;
			reader.SinceLimit = dtFrom;
			reader.RdfMode = bRDF;
			reader.RetrieveAsync(_url, RssFeedCallback, callback);
			return true;
		}
		public List<RssItem> GetRss(DateTime dtFrom, bool bRDF) {
			List<RssItem> rt = new List<RssItem>();

			if (!_isInitialized) return rt;
			if (reader == null) return rt;
			if (string.IsNullOrEmpty(_url)) return rt;
			reader.SinceLimit = dtFrom;
			reader.RdfMode = bRDF;
			RssFeed _feed = reader.Retrieve(_url);
			rt = GetRssItems(_feed);
			return rt;
		}

		/// <summary>
		/// Items whose IsNull is true are skipped; any exception while mapping discards items
		/// already built and returns an empty list.
		/// </summary>
		private List<RssItem> GetRssItems(RssFeed feed) {
			List<RssItem> rt = new List<RssItem>();
			if (feed.Items == null) return rt;
			try {
				for (int i = 0; i < feed.Items.Count; i++) {
					RssReader.RssItem temp;
					temp = feed.Items[i];

					if (temp.IsNull()) continue;
					RssItem item = new RssItem();

					item.Description = temp.Description;
					item.Datetime = temp.Date;
					item.Title = temp.Title;
					item.Image = temp.GetBigImage();
					rt.Add(item);
					item = null;

					LibSystem.ShortWaitMsec(1);

				}
			} catch {
				rt = new List<RssItem>();
			}

			return rt;
		}

		/// <summary>
		/// State is the delegate given to GetRssAsync; when it is null nothing is called, otherwise
		/// it receives a list, possibly empty.
		/// </summary>
		private void RssFeedCallback(RssFeed feed, object state) {
			if (state == null) return;
			RssItemCallback callback = (RssItemCallback)state;
			if (callback == null) return;
			List<RssItem> rt = GetRssItems(feed);
			if (rt == null) return;
			callback(rt);
		}

	}
}

using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using YoutubeExtractor;

namespace YouTubeWrapper
{
    public class Wrapper : IDisposable
    {
        private WebBrowser webBrowser;
        /// <summary>
        /// {0} receives the joined keywords plus any type filter built by CreateQuery.
        /// </summary>
        private string sBaseURL = "https://www.youtube.com/results?search_query={0}";

        //Search filter for playlists
        private string searchPlaylist = "sp=EgIQAw%253D%253D";

        //Search filter for channels
        private string searchChannel = "sp=EgIQAg%253D%253D";

        //Fires when a user has accessed the YouTube
        public event EventHandler Connected;
        public event YouTubeErrorMessage OnErrorMessage;
        private string _accessToken;
        public delegate void YouTubeErrorMessage(string sMessage);

        private bool _isInitialized = false;

        public delegate void VideoCallback(List<Video> videos, Exception ex);

        #region << Constructors/Destructors >>

        public Wrapper()
        {
            webBrowser = new WebBrowser();

            webBrowser.Name = "webBrowser";

            // Keeps page script errors from opening dialogs on the hidden control.
            webBrowser.ScriptErrorsSuppressed = true;

            //Make sure scrolling is disabled on webBrowser
            webBrowser.ScrollBarsEnabled = false;
        }

        #endregion << Constructors/Destructors >>

        #region << Login/Logoff >>

        public bool IsInitialized
        {
            get
            {
                return _isInitialized;
            }
        }

        public string AccessToken
        {
            get
            {
                return _accessToken;
            }
        }

        public bool DownloadImage
        {
            get;
            set;
        }

        /// <summary>
        /// Initialize YouTube object, passing in access token
        /// </summary>
        /// <param name="sAccessToken"></param>
        /// <returns></returns>
        public bool Initialize(string sAccessToken)
        {
            //Set flag, assume falure until initialized
            _isInitialized = false;

            _accessToken = sAccessToken;

            //Login to YouTube
            if (!Login())
                return false;
            else
                return true;
        }


        //
        //Login if we do not have an access token
        //
        public bool Login()
        {
            bool bReturn = false;

            if (!string.IsNullOrEmpty(_accessToken))
            {
                _isInitialized = true;
                return !bReturn;
            }

            //Fire event that we have connected to YouTube
            if (Connected != null)
                Connected(this, new EventArgs());

            //Set flag, success
            _isInitialized = true;

            //Set value to Exit
            bReturn = _isInitialized;

            return bReturn;
        }

        public bool Logoff()
        {
            return true;
        }

        #endregion << Login/Logoff >>

        #region "  Dispose  "

        public void Dispose()
        {
            Logoff();

            // Clears the token so a later Login does not reuse it.
            _accessToken = string.Empty;

            if (webBrowser != null)
                webBrowser.Dispose();

            // Nulling the field makes a second Dispose skip the browser dispose.
            webBrowser = null;
        }

        #endregion



        /// <summary>
        /// Async call to return a list of videos
        /// </summary>
        /// <param name="s">asc/desc</param>
        /// <param name="limit">number of items to return</param>
        /// <param name="dtFrom">begining date</param>
        /// <param name="dtTo">ending time span</param>
        /// <param name="type">video, playlist, etc</param>
        /// <param name="query">keywords</param>
        /// <returns>returns "true" when the search was started, and sends the result to callback</returns>
        public bool GetVideosAsync(SortOrder s, int limit, DateTime dtFrom, DateTime dtTo, YouTubeType type, bool bImage, List<string> query, VideoCallback callback)
        {
            //Make sure we are initialized
            if (!_isInitialized)
                return false;

            if (query == null)
                return false;


            string url = CreateQuery(type, query);

            SearchOptions options = new SearchOptions();
            options.Url = url;
            options.Type = type;
            options.Count = limit;
            options.Sort = s;
            options.DownloadImage = bImage;
            options.SinceDate = dtFrom;
            options.UntilDate = dtTo;
            // The one-minute timeout bounds the async search. The caller's callback travels as
            // user data and is cast back to VideoCallback in SearchCallback, so only a
            // VideoCallback or null may be passed here.
            IAsyncResult result = YouTubeAsync.Search(webBrowser, options, new TimeSpan(0, 1, 0), SearchCallback, callback);
            // True only means the search was started. Results or errors arrive later through
            // SearchCallback.
            return result != null;
        }

        /// <summary>
        /// Sync call to return a list of videos
        /// </summary>
        /// <param name="s">asc/desc</param>
        /// <param name="limit">number of items to return</param>
        /// <param name="dtFrom">begining date</param>
        /// <param name="dtTo">ending time span</param>
        /// <param name="type">video, playlist, etc</param>
        /// <param name="query">keywords</param>
        /// <returns>returns the list of videos found</returns>
        public List<Video> GetVideos(SortOrder s, int limit, DateTime dtFrom, DateTime dtTo, YouTubeType type, bool bImage, List<string> query)
        {
            // Returns an empty list, never null, when not initialized, when the query is null, or
            // when the search gives no response. Callers cannot tell these cases apart from a
            // search with no hits.
            List<Video> sReturn = new List<Video>();

            //Make sure we are initialized
            if (!_isInitialized)
                return sReturn;

            if (query == null)
                return sReturn;


            string url = CreateQuery(type, query);
            SearchOptions options = new SearchOptions();
            options.Url = url;
            options.Type = type;
            options.Count = limit;
            options.Sort = s;
            options.DownloadImage = bImage;
            options.SinceDate = dtFrom;
            options.UntilDate = dtTo;
            YouTubeResponse<YouTubeSearchResultCollection> result = YouTube.Search(webBrowser, options);
            // A null response ends the call here, so GetMessages only ever receives a response
            // that exists.
            if (result == null)
                return sReturn;

            sReturn = GetMessages(result.ResponseObject);

            return sReturn;
        }

      
        #region |     O T H E R     |

        //
        //Decode XML entities in a value
        //
        private string ConvertXmlValue(string sString)
        {
            string sReturn = sString.Replace("&amp;", "&");
            sReturn = sReturn.Replace("&lt;", "<");
            sReturn = sReturn.Replace("&gt;", ">");
            sReturn = sReturn.Replace("&quot;", "\"");
            sReturn = sReturn.Replace("&apos;", "'");
            sReturn = sReturn.Replace("&nbsp;", " ");
            return sReturn.Trim();
        }

        //
        //Create the querystring give the search paramteres for use with the youtube uri.
        //
        private string CreateQuery(YouTubeType type, List<string> query)
        {
            string sReturn = string.Empty;

            if (query == null)
                return sReturn;

            StringBuilder sb = new StringBuilder();
            foreach (string sValue in query)
            {
                if (string.IsNullOrEmpty(sValue))
                    continue;

                sb.Append(Uri.EscapeDataString(sValue)).Append("+");
            }
            if (sb.Length > 0)
                sb.Remove(sb.Length - 1, 1);
            // The filter is appended after the keywords, so it lands in the same {0} slot of
            // sBaseURL as a separate query parameter. Any type other than Playlist or Channel adds
            // no filter.
            if (type == YouTubeType.Playlist)
                sb.Append("&").Append(searchPlaylist);
            else if (type == YouTubeType.Channel)
                sb.Append("&").Append(searchChannel);

            sReturn = string.Format(sBaseURL, sb.ToString());
            sb = null;
            return sReturn;
        }

        #endregion |     O T H E R     |

        #region |     C A L L B A C K     |

        private void SearchCallback(YouTubeAsyncResponse<YouTubeSearchResultCollection> res)
        {
            if (res == null)
                return;

            //YouTube error message
            if (res.Result != YouTubeAsyncResponse<YouTubeSearchResultCollection>.enumResult.Success)
            {
                string sErr = res.ErrorMessage;
                if (string.IsNullOrEmpty(sErr) && res.ExceptionThrown != null)
                    sErr = res.ExceptionThrown.Message;
                if (OnErrorMessage != null)
                    OnErrorMessage(sErr);

                return;
            }

            List<Video> sResults = GetMessages(res.ResponseObject);

            // This cast relies on GetVideosAsync passing a VideoCallback as user data. Any other
            // type would throw InvalidCastException.
            VideoCallback callback = (VideoCallback)res.UserData;
            if (callback == null)
                return;

            callback(sResults, res.ExceptionThrown);
            sResults = null;
        }

        #endregion |     C A L L B A C K     |

        #region |     A D V A N C E D     |

        private List<Video> GetMessages(YouTubeSearchResultCollection result)
        {
            return result;
        }  


        #endregion |     A D V A N C E D     |
    }
}

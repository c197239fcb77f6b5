/*
 * Wraps the Twitterizer user and search calls so that a caller can sign in and receive search
 * results as the program's own Tweet objects. Initialize stores the given token and runs Login,
 * which opens a login dialog only when no token is held. It then fills the OAuth tokens and starts
 * an asynchronous user lookup, whose LoginCallback sets the initialized flag and raises Connected
 * or OnErrorMessage. Only after that flag is true will GetTweetsAsync or GetTweets search, using
 * the query list joined with commas. Results pass through the collection overload of GetTweets,
 * then GetTweet and GetMedia, where media classes come from a table built once in the constructor
 * by scanning this assembly for MediaAttribute.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

using TelneRel;
using Twitterizer;
using Twitterizer.Entities;

using System.Windows.Forms;

using System.Reflection;


namespace TwitterWrapper
{
    /// <summary>
    /// Wrapper class for Twitterizer2.
    /// </summary>
    public class Wrapper : IDisposable
    {
        /// <summary>
        /// Callback delegate to notify caller. This method is separate thread,
        /// since do not use UI method in this method.
        /// </summary>
        /// <param name="sMessage">Message of notification.</param>
        public delegate void TwitterErrorMessage(string sMessage);

        /// <summary>
        /// Result callback delegate.
        /// </summary>
        /// <param name="tweets"></param>
        /// <param name="ex"></param>
        public delegate void TweetCallback(List<Tweet> tweets, Exception ex);

        #region Constructor
        /// <summary>
        /// Constructor.
        /// </summary>
        public Wrapper()
        {
            // Builds the media type table before any search runs; if it stays empty, CreateMedia
            // returns null for every entity and tweets carry no Media.
            LoadMediaTypes();
        }

        #endregion

        #region Event Handler.
        /// <summary>
        /// Connect event. 
        /// </summary>
        public event EventHandler Connected;

        /// <summary>
        /// Error message event handler.
        /// </summary>
        public event TwitterErrorMessage OnErrorMessage;
        #endregion

        #region medias

        /// <summary>
        /// Media types and their classes.
        /// </summary>
        private Dictionary<TwitterMediaEntity.MediaTypes, Type> medias;

        #endregion

        #region Constants
        /// <summary>
        /// Initialize copies these four values into oauth, and Login also hands the consumer key
        /// and secret to TwitterLoginDialog.
        /// </summary>
        private const string access_token = "YOUR_ACCESS_TOKEN";
        private const string consumer_key = "YOUR_CONSUMER_KEY";
        private const string consumer_secret = "YOUR_CONSUMER_SECRET";
        private const string access_token_secret = "YOUR_ACCESS_TOKEN_SECRET";
        /// <summary>
        /// Passed to TwitterUserAsync.Show in Initialize; a successful lookup for it is what marks
        /// the wrapper initialized.
        /// </summary>
        private const string app_name = "ExampleCompany";
        #endregion

        #region Fields
        /// <summary>
        /// Set either from the token given to Initialize or from the dialog result in Login. A
        /// non-empty value makes Login skip the dialog, and Dispose clears it.
        /// </summary>
        private string _accessToken;
        #endregion

        #region Properies

        /// <summary>
        /// OAuth tokens.
        /// </summary>
        private OAuthTokens oauth = null;

        /// <summary>
        /// 初期化フラグ。
        /// </summary>
        private bool _isInitialized = false;

        /// <summary>
        /// 初期化フラグ。
        /// </summary>
        public bool IsInitialized
        {
            // Set only in LoginCallback, which runs after Initialize has returned, so this can
            // still be false right after Initialize returns true; Connected signals when it turns
            // true.
            get { return _isInitialized; }
        }

        /// <summary>
        /// Last access token.
        /// </summary>
        public string AccessToken
        {
            get { return _accessToken; }
        }

        /// <summary>
        ///  DisplayNmae.
        /// </summary>
        private EnumTwitterUser _name = EnumTwitterUser.DisplayName;

        /// <summary>
        /// DisplayNmae.
        /// </summary>
        public EnumTwitterUser DisplayName {
            // Read by GetTweet for every converted result to choose which user field goes into
            // Tweet.Name.
            get { return _name; }
            set { _name = value; }
        }

        #endregion

        #region Initialize / Login / Logoff

        /// <summary>
        /// Login and start verifying the account. Result is notified by login callback.
        /// </summary>
        public bool Initialize(String email, String pwd, string sAccessToken)
        {
            // Reset first so that both search methods refuse to run until the new lookup succeeds,
            // even when the wrapper was initialized before.
            _isInitialized = false;
            // Stored before Login because Login returns true without a dialog whenever this token
            // is non-empty.
            _accessToken = sAccessToken;

            bool blRes = Login(email, pwd);
            if (!blRes)
                return false;
              
            // A non-null oauth is the "logged in" test in both search methods; it is assigned here
            // before the lookup has confirmed anything.
            oauth = new OAuthTokens();
            oauth.AccessToken = access_token;
            oauth.ConsumerKey = consumer_key;
            oauth.ConsumerSecret = consumer_secret;
            oauth.AccessTokenSecret = access_token_secret;
                       
            // Call cahllback.
            IAsyncResult iresult = TwitterUserAsync.Show(oauth, app_name, null, new TimeSpan(0, 1, 0), LoginCallback);
            // True only means the lookup was started; the outcome arrives later through Connected
            // or OnErrorMessage.
            return iresult != null;
        }

        /// <summary>
        /// Dialog for login to twitter.
        /// </summary>
        /// <param name="email">Email address for login.</param>
        /// <param name="pwd">PassWord for login.</param>
        /// <returns>Login result.</returns>
        public bool Login(string email, string pwd)
        {
            bool iRet = false;
            // With a token already held this returns true at once, so the dialog appears only when
            // the token is null or empty.
            if (!string.IsNullOrEmpty(_accessToken))
                return !iRet;

            using (TwitterLoginDialog login =
                new TwitterLoginDialog(email, pwd, consumer_key, consumer_secret))
            {
                // Blocks the calling thread until the dialog closes.
                login.ShowDialog();

                if (login.TwitterOAuthResult != null)
                {
                    // The dialog's TokenSecret becomes the access token, and success means only
                    // that this string is non-empty.
                    this._accessToken = login.TwitterOAuthResult.TokenSecret;
                    iRet = !string.IsNullOrEmpty(_accessToken);
                }
            }

            // False when the dialog closed without an OAuth result or with an empty TokenSecret.
            return iRet;
        }

        /// <summary>
        /// 現状は何もしない。
        /// </summary>
        public bool Logoff()
        {
            // Only returns true; Dispose calls it before clearing the token.
            return true;
        }

        /// <summary>
        /// Release all resource.
        /// </summary>
        public void Dispose()
        {
            Logoff();
            // Clearing the token makes the next Login show the dialog again; oauth and the
            // initialized flag keep their values.
            _accessToken = string.Empty;
        }

        #endregion

        #region Get tweets

        /// <summary>
        /// Get tweets with asynchronous.
        /// </summary>
        /// <param name="idFrom">The oldest id of tweet to retrieve.</param>
        /// <param name="dtFrom">The oldest date time of tweet to retrieve.</param>
        /// <param name="dtTo">Unused currently.</param>
        /// <param name="iLimit">Max number of tweet to retrieve. 1-100 avaiable.</param>
        /// <param name="query">Query string list.</param>
        /// <returns>False if starting failed.</returns>
        public bool GetTweetsAsync(decimal idFrom, DateTime dtFrom, DateTime dtTo, int iLimit, List<string> query,
            TweetCallback callback)
        {
            // When any guard fails, false is returned and the TweetCallback is never invoked. For
            // example, a query list of "a" and "b" is searched as "a,b".
            if (!_isInitialized)
                return false;
            // Not logged in.
            if (this.oauth == null)
                return false;
            // No query list.
            if (query == null)
                return false;

            // Create query string.
            string sQuery = CreateQuery(query);
            // Search options.
            SearchOptions options = new SearchOptions()
            {
                SinceId = idFrom,
                SinceDate = dtFrom,
                Count = iLimit,
            };
            // Call search asynchronous.
            IAsyncResult iresult = TwitterSearchAsync.Search(oauth, sQuery, options, new TimeSpan(0, 1, 0), SearchCallback, callback);
            // True only means the request started. SearchCallback later converts the results and
            // passes them to the callback that travels along as user data.
            return iresult != null;
        }

        /// <summary>
        /// Get tweets with synchronous.
        /// </summary>
        /// <param name="idFrom">The oldest id of tweet to retrieve.</param>
        /// <param name="dtFrom">The oldest date time of tweet to retrieve.</param>
        /// <param name="dtTo">Unused currently.</param>
        /// <param name="iLimit">Max number of tweet to retrieve. 1-100 avaiable.</param>
        /// <param name="query">Query string list.</param>
        /// <returns>Return Tweet list.</returns>
        public List<Tweet> GetTweets(decimal idFrom, DateTime dtFrom, DateTime dtTo, int iLimit, List<string> query)
        {
            // Every early exit returns this empty list rather than null, so a caller sees no
            // tweets both when nothing matched and when the wrapper was not ready.
            List<Tweet> lstRes = new List<Tweet>();

            if (!_isInitialized)
                return lstRes;
            // Not logged in.
            if (this.oauth == null)
                return lstRes;
            // No query list.
            if (query == null)
                return lstRes;

            // Create query string.
            string sQuery = CreateQuery(query);
            // Search options.
            SearchOptions options = new SearchOptions()
            {
                SinceId = idFrom,
                SinceDate = dtFrom,
                Count = iLimit,
            };
            // Call search synchronous.
            TwitterResponse<TwitterSearchResultCollection> callback =
                TwitterSearch.Search(oauth, sQuery, options);
            // A null response yields the same empty list as the guards above.
            if (callback == null)
                return lstRes;

            // Create Tweet list.
            lstRes = GetTweets(callback.ResponseObject);
            return lstRes;
        }

        #endregion

        #region LoadMethod

        /// <summary>
        /// Maps each MediaType to the concrete class in this assembly that carries MediaAttribute,
        /// for CreateMedia to instantiate later.
        /// </summary>
        private void LoadMediaTypes()
        {
            medias = new Dictionary<TwitterMediaEntity.MediaTypes, Type>();

            // Any exception ends the scan but keeps the types added before it, so the table may be
            // partial or empty.
            try
            {
                Type[] types = this.GetType().Assembly.GetTypes();
                if (types == null) return;

                foreach (Type type in types)
                {
                    // Abstract types and interfaces are skipped because CreateMedia could not
                    // create instances of them.
                    if (type.IsAbstract || type.IsInterface)
                        continue;

                    // Passing true for inherit also counts a MediaAttribute placed on a base
                    // class.
                    object[] cols = type.GetCustomAttributes(typeof(MediaAttribute), true);
                    if (cols == null || cols.Length == 0)
                        continue;

                    // Only the first matching attribute is used, so each class registers under one
                    // MediaType.
                    MediaAttribute attr = cols[0] as MediaAttribute;
                    if (attr == null)
                        continue;

                    // Add throws on a second class for the same MediaType, and the catch then
                    // stops the scan at that point.
                    medias.Add(attr.MediaType, type);
                    attr = null;
                }

                types = null;

            }
            catch
            { 
                // Media types are optional, so errors are ignored.
            }
            finally
            { 
            
            }
        }

        /// <summary>
        /// Async call search method.
        /// </summary>
        /// <param name="oauth"></param>
        /// <param name="sQuery"></param>
        /// <param name="options"></param>
        /// <param name="ts"></param>
        /// <param name="UserData"></param>
        private void ResultCallback(OAuthTokens oauth, string sQuery, SearchOptions options, TimeSpan ts, object UserData)
        {
            // Async search.
            IAsyncResult iar = TwitterSearchAsync.Search(oauth, sQuery, options, new TimeSpan(0, 1, 0), SearchCallback);
        }
       
        /// <summary>
        /// LoginCallback
        /// </summary>
        /// <param name="res"></param>
        private void LoginCallback(TwitterAsyncResponse<TwitterUser> res)
        {
            // Connected and OnErrorMessage handlers run from inside this callback. A null response
            // leaves the wrapper uninitialized without any message.
            if (res == null)
            { 
                // error.
                _isInitialized = false;
            }
            // error
            else if (res.Result != RequestResult.Success)
            {
                _isInitialized = false;

                // The response's ErrorMessage is preferred and the exception text is the fallback;
                // if both are missing, the handler receives null or empty.
                string sErr = res.ErrorMessage;
                if (string.IsNullOrEmpty(sErr) && res.ExceptionThrown != null)
                    sErr = res.ExceptionThrown.Message;

                if (OnErrorMessage != null)
                    OnErrorMessage(sErr);
            }
            // OK
            else
            {
                // This success branch is the only place the wrapper becomes initialized.
                _isInitialized = true;
                // Raise Connected event.
                if (Connected != null)
                    Connected(this, new EventArgs());
            }
        }
               
        #endregion

        #region Search callback.

        /// <summary>
        /// On a failed search only OnErrorMessage is raised, and the caller's TweetCallback is not
        /// invoked, so a caller waiting on it gets no result.
        /// </summary>
        private void SearchCallback(TwitterAsyncResponse<TwitterSearchResultCollection> res)
        {
            if (res == null)
                return;
            
            // error
            if (res.Result != RequestResult.Success)
            {
                string sErr = res.ErrorMessage;
                if (string.IsNullOrEmpty(sErr) && res.ExceptionThrown != null)
                    sErr = res.ExceptionThrown.Message;

                if (OnErrorMessage != null)
                    OnErrorMessage(sErr);

                return;
            }

            if (res == null)
                return;

            // Results are converted before the callback is checked, so the conversion work is done
            // even when no callback was supplied.
            List<Tweet> tweets = GetTweets(res.ResponseObject);
            // The user data must be a TweetCallback or null; any other object makes this cast
            // throw an InvalidCastException.
            TweetCallback callback = (TweetCallback) res.UserData;
            if (callback == null)
                return;
            // Whatever exception the response holds is passed along, even though the result was
            // reported as successful.
            callback(tweets, res.ExceptionThrown);
            tweets = null;
        }

        #endregion



        #region UTILITIES
        
        /// <summary>
        /// Decodes these six named entities in this order and then trims. Because "&amp;amp;" is
        /// handled first, "&amp;amp;lt;" becomes "&amp;lt;" and then "&lt;". Numeric entities are
        /// left unchanged, and null input throws, which GetTweet catches.
        /// </summary>
        private string ConvertXmlValue(string sString)
        {
            string sRes = sString.Replace("&amp;", "&");
            sRes = sRes.Replace("&lt;", "<");
            sRes = sRes.Replace("&gt;", ">");
            sRes = sRes.Replace("&quot;", "\"");
            sRes = sRes.Replace("&apos;", "'");
            sRes = sRes.Replace("&nbsp;", " ");
            return sRes.Trim();
        }

        /// <summary>
        /// Create query string from query list.
        /// </summary>
        /// <param name="query">Query list.</param>
        /// <returns>Query string.</returns>
        private string CreateQuery(List<string> query)
        {
            // Empty and null entries are skipped; for example, "a", "" and "b" become "a,b".
            StringBuilder sb = new StringBuilder();
            if (query == null)
                return sb.ToString();

            foreach (string s in query)
            {
                if (string.IsNullOrEmpty(s))
                    continue;

                sb.Append(s).Append(",");
            }
            // Removes the trailing comma; a list with no usable entries gives an empty string.
            if (sb.Length > 0)
                sb.Remove(sb.Length - 1, 1);
            return sb.ToString();
        }

        /// <summary>
        /// Any exception while converting, including from the image download or from a bad profile
        /// URI, drops the whole tweet by returning null.
        /// </summary>
        private Tweet GetTweet(TwitterSearchResult tweet)
        {
            Tweet res = null;

            if (tweet == null)
                return res;

            try
            {
                res = new Tweet();
                res.Id = tweet.Id;
                res.Datetime = tweet.CreatedDate;
                res.Message = ConvertXmlValue(tweet.Text);

                // DisplayName is also the fallback for any other enum value.
                if (_name == EnumTwitterUser.DisplayName)
                    res.Name = tweet.FromUserDisplayName;
                else if (_name == EnumTwitterUser.ScreenName)
                    res.Name = "@" + tweet.FromUserScreenName;
                else if (_name == EnumTwitterUser.IdName)
                    res.Name = tweet.FromUserId.ToString();
                else
                    res.Name = tweet.FromUserDisplayName;

                // A profile image location that is not a valid absolute URI makes new Uri throw,
                // and the whole tweet is dropped.
                if (!string.IsNullOrEmpty(tweet.ProfileImageLocation))
                    res.Picture = ImageHelper.GetImage(new Uri(tweet.ProfileImageLocation));
                              
                if (tweet.Entities != null && tweet.Entities.Count > 0)
                    res.Media = GetMedia(tweet.Entities);
            }
            catch
            {
                res = null;
            }
            return res;
        }

        /// <summary>
        /// Creates a new instance of the class registered for the type through its parameterless
        /// constructor. Returns null when the table is empty, the type is Unknown or unregistered,
        /// creation throws, or the object is not a Media.
        /// </summary>
        private Media CreateMedia(TwitterMediaEntity.MediaTypes sType)
        {
            Media res = null;

            if (medias == null || medias.Count == 0)
                return res;

            if (sType == TwitterMediaEntity.MediaTypes.Unknown)
                return res;
            
            try
            {
                if (!medias.ContainsKey(sType))
                    return res;

                Type type = medias[sType];
                if (type == null)
                    return res;

                res = System.Activator.CreateInstance(type) as Media;
                type = null;
            }
            catch
            {
                res = null;
            }
            return res;
        }

        /// <summary>
        /// Returns the Media for the first media entity whose type has a registered class, or null
        /// when no entity qualifies.
        /// </summary>
        private Media GetMedia(TwitterEntityCollection entities)
        {
            Media res = null;

            if (entities == null)
                return res;

            if (entities.Count == 0)
                return res;

            foreach (TwitterEntity entity in entities)
            {
                if (entity == null)
                    continue;

                // This exact type comparison also rejects classes derived from TwitterMediaEntity.
                if (entity.GetType() != typeof(TwitterMediaEntity))
                    continue;

                TwitterMediaEntity tenty = entity as TwitterMediaEntity;
                if (tenty == null)
                    continue;

                // When an entity's type has no class, the loop moves on so that a later entity can
                // still supply the media.
                res = CreateMedia(tenty.MediaType);
                if (res == null)
                    continue;

                // Set fills the new Media from the entity before the loop stops at the first
                // success.
                res.Set(tenty);
                tenty = null;

                // Only one entity is acceptable.
                break;
            }
            
            return res;
        }

        /// <summary>
        /// Converts results in collection order and skips null entries and tweets that GetTweet
        /// rejects, so the list can be shorter than the collection.
        /// </summary>
        private List<Tweet> GetTweets(TwitterSearchResultCollection result)
        {
            List<Tweet> lstRes = new List<Tweet>();
            if (result == null)
                return lstRes;

            try
            {
                if (result == null)
                    return lstRes;

                for (int i = 0; i < result.Count; i++)
                {
                    TwitterSearchResult temp = result[i];
                    if (temp == null)
                        continue;

                    // Add tweet to list.
                    Tweet tweet = this.GetTweet(temp);
                    if (tweet == null)
                        continue;

                    lstRes.Add(tweet);
                    tweet = null;
                    temp = null;

                    TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1);
                }
            }
            catch
            {
                // Any exception in the loop discards the tweets already converted and returns an
                // empty list.
                lstRes = new List<Tweet>();
            }
            return lstRes;
        }

        #endregion
    }
}

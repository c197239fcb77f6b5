/*
 * Wraps a Facebook Graph client to log in, read wall posts, news feeds and fan page posts, and
 * turn the JSON results into WallPost objects. Initialize first obtains an access token through
 * Login, then builds the FacebookClient and subscribes Facebook_GetCompleted, so every query
 * method depends on a successful Initialize. Synchronous queries call Get and parse at once.
 * Asynchronous queries pass the caller's WallPostCallback as the request's user state, and
 * Facebook_GetCompleted parses the result and invokes it. Parsing runs GetPosts, GetPost,
 * GetMediaFromAttachments, GetAttachment and CreateMedia, which instantiates the media classes
 * registered by LoadMediaTypes through MediaAttribute.
 */
using TelneRel;
using TelneRel.Functions.SystemInfo;
using Facebook;
using Facebook.Utility;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;

namespace FacebookWrapper
{
    /// <summary>
    /// Holds one FacebookClient and one access token per instance; the query methods return false,
    /// null or an empty list until Initialize has succeeded.
    /// </summary>
    public class Wrapper : IDisposable
    {
        /// <summary>
        /// Passed as the user state of GetAsync and cast back in Facebook_GetCompleted; that
        /// handler calls it only after checking that the request had no error, so ex arrives null
        /// there and failures go to OnErrorMessage instead.
        /// </summary>
        public delegate void WallPostCallback(List<WallPost> wallPosts, Exception ex);
        public delegate void FacebookErrorMessage(string sMessage);
        /// <summary>
        /// Raised at the end of Initialize, after the client exists and IsInitialized is already
        /// true.
        /// </summary>
        public event EventHandler Connected = null;
        /// <summary>
        /// Raised with the message of a failed asynchronous request or of an exception thrown while
        /// handling a completed one.
        /// </summary>
        public event FacebookErrorMessage OnErrorMessage;

        /// <summary>
        /// Created by Initialize and set back to null by Dispose; its GetCompleted subscription is
        /// what delivers every asynchronous result.
        /// </summary>
        FacebookClient fb = null;
        /// <summary>
        /// Maps the MediaType string of a MediaAttribute to the class carrying it; filled once by
        /// the constructor and looked up with the attachment's "type" field.
        /// </summary>
        Dictionary<string, Type> medias;
        string email = string.Empty;
        string password = string.Empty;
        /// <summary>
        /// Becomes true only at the end of a successful Initialize; AnalyzeFacebookException clears
        /// it on an OAuth error.
        /// </summary>
        bool _isInitialized = false;
        /// <summary>
        /// When this already holds a token, Login skips the dialog and the token is used as is.
        /// </summary>
        string accessToken;
        /// <summary>
        /// Permission scope handed to the login dialog for both login and logoff.
        /// </summary>
        const string permissions = "email,public_profile,user_friends,manage_pages,user_posts";
        bool _searchForNewsFeeds = false;
        bool _fanPageMode = false;

        /// <summary>
        /// Used for the login dialog and as the client's AppId.
        /// </summary>
        const string app_id = "YOUR_APP_ID";
        const string api_key = "YOUR_APP_ID";
        const string secret = "YOUR_APP_SECRET";

        /// <summary>
        /// Media types are loaded here so CreateMedia can resolve attachment types from the first
        /// query on.
        /// </summary>
        public Wrapper()
        {
            LoadMediaTypes();
        }

        public bool IsInitialized
        {
            get { return _isInitialized; }
        }

        public string AccessToken
        {
            get { return accessToken; }
        }

        public bool SearchForNewsFeeds
        {
            get { return _searchForNewsFeeds; }
            set { _searchForNewsFeeds = value; }
        }

        public bool FanPageMode
        {
            get { return _fanPageMode; }
            set { _fanPageMode = value; }
        }

        /// <summary>
        /// Inicializa a variável que contém a conexão com a Rede Social.
        /// </summary>
        /// <param name="sEmail">Conta de E-mail.</param>
        /// <param name="sPassword">Senha.</param>
        /// <param name="sAccessToken">Token que conta as informações de sessão do Wrapper com o Facebook.</param>
        /// <returns>Booleano indicando se as permissões necessárias foram retornadas com sucesso e as propriedades anteriores foram inicializadas com sucesso.</returns>
        public bool Initialize(string guid, string sEmail, string sPassword, string sAccessToken, bool bSearchForNewsFeeds, bool bFanPage)
        {
            // Cleared first so that a failed login leaves the wrapper uninitialized even if an
            // earlier Initialize had succeeded.
            _isInitialized = false;
            // Stored before Login runs, so a non-empty token supplied by the caller bypasses the
            // login dialog.
            accessToken = sAccessToken;
            email = sEmail;
            password = sPassword;
            _searchForNewsFeeds = bSearchForNewsFeeds;
            _fanPageMode = bFanPage;

            // Login may replace accessToken with the token from the dialog, or clear it when OAuth
            // fails.
            if (!Login(guid, sEmail, sPassword))
                return false;

            fb = new FacebookClient(accessToken);
            fb.AppId = app_id;
            fb.AppSecret = secret;
            // Pins the Graph API version used for every request made through this client.
            fb.Version = "v2.4";
            // Every GetAsync issued through fb completes through this handler, which is how the
            // WallPostCallback gets called.
            fb.GetCompleted += new EventHandler<FacebookApiEventArgs>(Facebook_GetCompleted);

            _isInitialized = true;

            if (Connected != null)
                Connected(this, new EventArgs());

            return true;
        }

        /// <summary>
        /// Shows a modal login dialog and stores the OAuth token it returns. Returns true without a
        /// dialog when a token is already stored; returns false when OAuth fails or the dialog
        /// closes without a result, and in that last case the stored token is left untouched.
        /// </summary>
        public bool Login(string guid, string email, string password)
        {
            bool bLogin = false;
            // bLogin is still false here, so this returns true: an existing token counts as logged
            // in.
            if (!String.IsNullOrEmpty(accessToken)) return !bLogin;
            FacebookClient client = new FacebookClient();
            // The dialog is disposed when the block ends, after its result has been read.
            using (var loginForm = new FacebookLoginDialog(client, guid, email, password, app_id, permissions))
            {
                loginForm.ShowDialog();
                if (loginForm != null && loginForm.FacebookOAuthResult != null)
                {
                    if (loginForm.FacebookOAuthResult.IsSuccess)
                    {
                        accessToken = loginForm.FacebookOAuthResult.AccessToken;
                        bLogin = true;
                    }
                    else
                    {
                        // Clearing the token means the next Login will show the dialog again.
                        accessToken = string.Empty;
                        Debug.WriteLine(loginForm.FacebookOAuthResult.ErrorDescription);
                        bLogin = false;
                    }
                }
            }
            client = null;
            return bLogin;
        }

        /// <summary>
        /// Returns false without doing anything when there is no client or no token. Otherwise it
        /// asks the dialog to log off the current token; the result is true whenever no exception
        /// is thrown, whatever LogOff itself returns.
        /// </summary>
        public bool Logoff(string guid, string email, string password)
        {
            bool bLogoff = false;
            if (fb == null) return bLogoff;
            if (String.IsNullOrEmpty(accessToken)) return bLogoff;
            try
            {
                using (FacebookLoginDialog loginForm = new FacebookLoginDialog(fb, guid, email, password, app_id, permissions))
                {
                    if (loginForm.LogOff(accessToken)) Debug.WriteLine("Logoff");
                }
                bLogoff = true;
            }
            catch (Exception)
            {
                bLogoff = false;
            }
            // Reached in both the success and the exception path, so after a call that passed the
            // guards the token is always empty.
            accessToken = string.Empty;
            return bLogoff;
        }

        public bool Logoff()
        {
            return Logoff(string.Empty, string.Empty, string.Empty);
        }

        /// <summary>
        /// Logoff runs first because it returns early once fb or the token is gone; the handler is
        /// detached afterwards.
        /// </summary>
        public void Dispose()
        {
            Logoff();
            accessToken = string.Empty;
            // A new delegate instance removes the earlier subscription because delegates compare
            // equal by target and method.
            if (fb != null) fb.GetCompleted -= new EventHandler<FacebookApiEventArgs>(Facebook_GetCompleted);
            fb = null;
        }

        /// <summary>
        /// Looks up the user's pages through a blocking me/accounts request, then starts an
        /// asynchronous feed request for the page whose name matches. Returns false when not
        /// initialized or when no page matches; true only means the feed request was queued.
        /// </summary>
        public bool GetFanPagePostsAsync(string fanPage, DateTime dtFrom, DateTime dtTo, int iLimit, WallPostCallback callback)
        {
            if (!_isInitialized) return false;
            if (fb == null) return false;

            var parameters = new Dictionary<string, object>();
            parameters.Add("fields", "id,name");
            parameters.Add("format", "json");
            // The DateHelper value is rounded up before the int cast, so 100.3 becomes 101.
            parameters.Add("since", (int)(Math.Ceiling((double)DateHelper.ConvertDateToDouble(dtFrom))));

            List<Account> al = GetAccounts((JsonObject)fb.Get("me/accounts", parameters));
            if (al == null) return false;
            // Names are compared ignoring case, and with several matching pages the first one in
            // the response wins.
            string idFanPage = al.Where(a => String.Compare(a.Name, fanPage, true) == 0).Select(a => a.Id).FirstOrDefault();
            al = null;

            if (String.IsNullOrEmpty(idFanPage)) return false;

            return GetWallPostsAsync(idFanPage, dtFrom, dtTo, iLimit, callback);
        }

        /// <summary>
        /// Returns true as soon as the request is queued; posts or errors arrive later through the
        /// callback or OnErrorMessage.
        /// </summary>
        public bool GetWallPostsAsync(string id, DateTime dtFrom, DateTime dtTo, int iLimit, WallPostCallback callback)
        {
            if (!_isInitialized) return false;
            if (fb == null) return false;

            var parameters = new Dictionary<string, object>();
            parameters.Add("fields", "id,from,created_time,message,attachments");
            parameters.Add("format", "json");
            // Both bounds are rounded up before the int cast, so 100.3 becomes 101.
            parameters.Add("since", (int)(Math.Ceiling((double)DateHelper.ConvertDateToDouble(dtFrom))));
            parameters.Add("until", (int)(Math.Ceiling((double)DateHelper.ConvertDateToDouble(dtTo))));
            parameters.Add("limit", iLimit);

            // The callback travels as the user state and is cast back to WallPostCallback in
            // Facebook_GetCompleted.
            fb.GetAsync(String.Format("{0}/feed", id), parameters, callback);

            return true;
        }

        public bool GetWallPostsAsync(DateTime dtFrom, DateTime dtTo, int iLimit, WallPostCallback callback)
        {
            return GetWallPostsAsync("me", dtFrom, dtTo, iLimit, callback);
        }

        /// <summary>
        /// Blocking version of the "me" feed query; every failure path returns an empty list rather
        /// than null.
        /// </summary>
        public List<WallPost> GetWallPosts(DateTime dtFrom, DateTime dtTo, int iLimit)
        {
            List<WallPost> wallPosts = new List<WallPost>();
            if (!_isInitialized) return wallPosts;
            if (fb == null) return wallPosts;

            var parameters = new Dictionary<string, object>();
            parameters.Add("fields", "id,from,created_time,message,attachments");
            parameters.Add("format", "json");
            // Unlike the asynchronous methods, the value is cast straight to int, which truncates:
            // 100.7 becomes 100, not 101.
            parameters.Add("since", (int)(double)DateHelper.ConvertDateToDouble(dtFrom));
            parameters.Add("until", (int)(double)DateHelper.ConvertDateToDouble(dtTo));
            parameters.Add("limit", iLimit);

            // Blocks until the response arrives; a failed request throws out of this method
            // instead of reaching OnErrorMessage.
            JsonObject jsonObjects = (JsonObject)(fb.Get("me/feed", parameters));
            if (jsonObjects == null) return wallPosts;
            wallPosts = GetPosts(jsonObjects);

            return wallPosts;
        }

        /// <summary>
        /// Same parameters as GetWallPostsAsync, but reads the "me/home" edge.
        /// </summary>
        public bool GetNewsFeedsAsync(DateTime dtFrom, DateTime dtTo, int iLimit, WallPostCallback callback)
        {
            if (!_isInitialized) return false;
            if (fb == null) return false;

            var parameters = new Dictionary<string, object>();
            parameters.Add("fields", "id,from,created_time,message,attachments");
            parameters.Add("format", "json");
            parameters.Add("since", (int)(Math.Ceiling((double)DateHelper.ConvertDateToDouble(dtFrom))));
            parameters.Add("until", (int)(Math.Ceiling((double)DateHelper.ConvertDateToDouble(dtTo))));
            parameters.Add("limit", iLimit);

            fb.GetAsync("me/home", parameters, callback);

            return true;
        }

        /// <summary>
        /// Blocking counterpart of GetNewsFeedsAsync, with the same rounding of the date bounds.
        /// </summary>
        public List<WallPost> GetNewsFeeds(DateTime dtFrom, DateTime dtTo, int iLimit)
        {
            List<WallPost> wallPosts = new List<WallPost>();
            if (!_isInitialized) return wallPosts;
            if (fb == null) return wallPosts;

            var parameters = new Dictionary<string, object>();
            parameters.Add("fields", "id,from,created_time,message,attachments");
            parameters.Add("format", "json");
            parameters.Add("since", (int)(Math.Ceiling((double)DateHelper.ConvertDateToDouble(dtFrom))));
            parameters.Add("until", (int)(Math.Ceiling((double)DateHelper.ConvertDateToDouble(dtTo))));
            parameters.Add("limit", iLimit);

            JsonObject jsonObjects = (JsonObject)(fb.Get("me/home", parameters));
            if (jsonObjects == null) return wallPosts;
            wallPosts = GetPosts(jsonObjects);

            return wallPosts;
        }

        /// <summary>
        /// Fetches any Graph object by id with a blocking request; GetAttachment calls it when an
        /// attachment carries no inline media.
        /// </summary>
        public JsonObject GetMedia(string idMedia)
        {
            JsonObject jsonObjectMedia = null;
            if (!_isInitialized) return jsonObjectMedia;
            jsonObjectMedia = (JsonObject)(fb.Get(idMedia));
            return jsonObjectMedia;
        }


        #region Métodos Privados

        /// <summary>
        /// Scans this assembly for concrete classes carrying MediaAttribute and registers each
        /// under its MediaType, using the first attribute found. Any exception ends the scan
        /// silently, leaving the entries added before it.
        /// </summary>
        private void LoadMediaTypes()
        {
            medias = new Dictionary<string, Type>();
            try
            {
                Type[] types = GetType().Assembly.GetTypes();
                if (types == null) return;

                foreach (Type item in types)
                {
                    // Interfaces and abstract classes are skipped because Activator.CreateInstance
                    // in CreateMedia cannot build them.
                    if (item.IsInterface | item.IsAbstract)
                        continue;

                    object[] attrs = item.GetCustomAttributes(typeof(MediaAttribute), true);
                    if (attrs == null || attrs.Length == 0)
                        continue;

                    MediaAttribute attr = attrs[0] as MediaAttribute;
                    if (attr == null)
                        continue;

                    // A second class with the same MediaType makes Dictionary.Add throw, which
                    // stops the scan at that point.
                    medias.Add(attr.MediaType, item);
                }
                types = null;
            }
            catch { }
            finally { }
        }

        #endregion

        #region Get Account

        /// <summary>
        /// Builds an Account from an entry that has both an "id" and a "name"; returns null when
        /// either is missing or when reading the entry throws.
        /// </summary>
        private Account GetAccount(JsonObject obj)
        {
            Account account = null;
            if (obj == null) return account;
            try
            {
                bool b = false;
                object oId = null;
                b = obj.TryGetValue("id", out oId);
                if (!b | oId == null) return account;
                string sId = System.Convert.ToString(oId);
                if (String.IsNullOrEmpty(sId)) return account;

                object oName = null;
                b = obj.TryGetValue("name", out oName);
                if (!b | oName == null) return account;
                string sName = System.Convert.ToString(oName);
                if (String.IsNullOrEmpty(sId)) return account;

                account = new Account();
                account.Id = sId;
                account.Name = sName;
            }
            catch { account = null; }
            return account;
        }

        /// <summary>
        /// Treats the first member of the response object as the array of account entries and keeps
        /// each entry GetAccount accepts. A cast failure or any other exception discards the
        /// partial list and returns an empty one.
        /// </summary>
        private List<Account> GetAccounts(JsonObject result)
        {
            List<Account> accounts = new List<Account>();
            if (result == null) return accounts;
            try
            {
                JsonArray jsonObjects = null;
                if (result != null)
                    jsonObjects = (JsonArray)result[0];
                if (jsonObjects != null)
                {
                    foreach (JsonObject jsonObject in jsonObjects)
                    {
                        if (jsonObject == null) continue;
                        Account account = GetAccount(jsonObject);
                        if (account == null) continue;
                        accounts.Add(account);
                        account = null;
                        TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1);
                    }
                }
            }
            catch { accounts = new List<Account>(); }
            return accounts;
        }

        #endregion

        #region Get Media

        /// <summary>
        /// Takes only the first element of the attachments "data" array; any further attachments
        /// are ignored. It has no try block, so a cast failure propagates to the catch in GetPost.
        /// </summary>
        private Media GetMediaFromAttachments(JsonObject jsonObject)
        {
            Media media = null;

            if (jsonObject == null) return media;
            object data = null;
            bool b = jsonObject.TryGetValue("data", out data);
            if (!b | data == null) return media;
            JsonArray jsonObjects = (JsonArray)data;
            if (jsonObjects == null || jsonObjects.Count == 0) return media;
            Attachment atc = GetAttachment((JsonObject)jsonObjects[0]);
            if (atc == null) return media;
            media = atc.Media;
            atc = null;
            return media;
        }

        /// <summary>
        /// Title, description and url are optional and default to empty. The "type" must map to a
        /// registered media class and "target" must carry an id, otherwise null is returned. The
        /// media is filled from the inline "media" object when present, otherwise from an extra
        /// blocking Graph request for the target id. Any exception yields null.
        /// </summary>
        private Attachment GetAttachment(JsonObject obj)
        {
            Attachment attachment = null;
            if (obj == null) return attachment;
            try
            {
                bool b = false;

                object oTitle = null;
                b = obj.TryGetValue("title", out oTitle);
                string sTitle = string.Empty;
                if (b && oTitle != null)
                    sTitle = System.Convert.ToString(oTitle);

                object oDescription = null;
                b = obj.TryGetValue("description", out oDescription);
                string sDescription = string.Empty;
                if (b && oDescription != null)
                    sDescription = System.Convert.ToString(oDescription);

                object oUrl = null;
                b = obj.TryGetValue("url", out oUrl);
                string sUrl = string.Empty;
                if (b && oUrl != null)
                    sUrl = System.Convert.ToString(oUrl);

                object oType = null;
                b = obj.TryGetValue("type", out oType);
                string sType = string.Empty;
                if (b && oType != null)
                    sType = System.Convert.ToString(oType);
                Media media = CreateMedia(sType);
                if (media == null) return attachment;

                object oTarget = null;
                b = obj.TryGetValue("target", out oTarget);
                if (!b | oTarget == null) return attachment;
                JsonObject jsonObjectTarget = (JsonObject)oTarget;
                if (jsonObjectTarget == null) return attachment;
                object oId = null;
                b = jsonObjectTarget.TryGetValue("id", out oId);
                jsonObjectTarget = null;
                if (!b | oId == null) return attachment;
                string sId = System.Convert.ToString(oId);

                object oMedia = null;
                b = obj.TryGetValue("media", out oMedia);
                // Only in this branch is the media's Id assigned from target.id before Set reads
                // the inline object.
                if (b)
                {
                    JsonObject jsonObjectMedia = (JsonObject)oMedia;
                    if (jsonObjectMedia == null) return attachment;
                    media.Id = sId;
                    media.Set(jsonObjectMedia);
                    jsonObjectMedia = null;
                }
                else
                {
                    // One additional synchronous request per attachment without inline media, made
                    // while parsing a feed.
                    JsonObject jsonObjectMedia = GetMedia(sId);
                    if (jsonObjectMedia == null) return attachment;
                    media.Set(jsonObjectMedia);
                    jsonObjectMedia = null;
                }

                attachment = new Attachment();
                attachment.Title = sTitle;
                attachment.Description = sDescription;
                attachment.URL = sUrl;
                attachment.Media = media;
                media = null;
            }
            catch { attachment = null; }

            return attachment;
        }

        /// <summary>
        /// Creates an instance of the class registered for sType through its parameterless
        /// constructor. The lookup uses the dictionary's default comparer, so it is case-sensitive;
        /// an unknown type, an empty map or a failed construction gives null.
        /// </summary>
        private Media CreateMedia(string sType)
        {
            Media media = null;
            if (medias == null || medias.Count == 0) return media;
            if (String.IsNullOrEmpty(sType)) return media;

            try
            {
                if (!medias.ContainsKey(sType)) return media;
                Type type = medias[sType];
                if (type == null) return media;
                media = Activator.CreateInstance(type) as Media;
                type = null;
            }
            catch { media = null; }
            return media;
        }

        #endregion

        #region Get Post

        /// <summary>
        /// Builds a WallPost from a feed entry. It requires an id, a "from" object and a parseable
        /// created_time; the message is optional. The media comes from the first attachment, and
        /// the author's picture is fetched from the "from" id. Any exception yields null.
        /// </summary>
        private WallPost GetPost(JsonObject obj)
        {
            WallPost wallPost = null;
            if (obj == null) return wallPost;

            try
            {
                bool b = false;
                object oId = null;
                b = obj.TryGetValue("id", out oId);
                if (!b | oId == null) return wallPost;
                string sId = System.Convert.ToString(oId);
                if (String.IsNullOrEmpty(sId)) return wallPost;

                object oFrom = null;
                b = obj.TryGetValue("from", out oFrom);
                if (!b | oFrom == null) return wallPost;
                JsonObject jsonObject = (JsonObject)oFrom;
                if (jsonObject == null) return wallPost;

                object oMessage = null;
                b = obj.TryGetValue("message", out oMessage);
                string sMessage = string.Empty;
                if (b && oMessage != null)
                    sMessage = System.Convert.ToString(oMessage);

                object oTime = null;
                b = obj.TryGetValue("created_time", out oTime);
                if (!b | oTime == null) return wallPost;
                DateTime dt = DateTime.MinValue;
                // TryParse leaves MinValue when parsing fails, so the following check rejects
                // entries with an unreadable time.
                DateTime.TryParse(System.Convert.ToString(oTime), out dt);
                if (dt == DateTime.MinValue) return wallPost;

                object oAttachments = null;
                b = obj.TryGetValue("attachments", out oAttachments);
                Media media = null;
                if (b | oAttachments != null)
                {
                    media = GetMediaFromAttachments((JsonObject)oAttachments);
                    oAttachments = null;
                }

                // A post with only a photo attachment is kept; one with neither a message nor a
                // usable attachment is dropped and null is returned.
                if (String.IsNullOrEmpty(sMessage) & media == null) return wallPost;

                wallPost = new WallPost();
                wallPost.Id = sId;
                wallPost.Datetime = dt;
                wallPost.Message = sMessage;

                object oName = null;
                b = jsonObject.TryGetValue("name", out oName);
                if (b && oName != null)
                    wallPost.Name = System.Convert.ToString(oName);

                object oPicture = null;
                // The author's id from "from" is used to build the picture address.
                b = jsonObject.TryGetValue("id", out oPicture);
                if (b | oPicture != null)
                {
                    string url = String.Format("https://graph.facebook.com/{0}/picture", System.Convert.ToString(oPicture));
                    // The Graph picture endpoint for the author is handed to ImageHelper.GetImage
                    // once for every post parsed.
                    wallPost.Picture = ImageHelper.GetImage(new Uri(url));
                }

                wallPost.Media = media;
                media = null;
            }
            catch { wallPost = null; }
            return wallPost;
        }

        /// <summary>
        /// Same shape as GetAccounts: the first member of the response is read as the entry array.
        /// An exception discards the posts parsed so far and returns an empty list.
        /// </summary>
        private List<WallPost> GetPosts(JsonObject result)
        {
            List<WallPost> wallPosts = new List<WallPost>();
            if (result == null) return wallPosts;
            try
            {
                JsonArray jsonObjects = null;
                if (result != null)
                    jsonObjects = (JsonArray)result[0];
                if (jsonObjects != null)
                {
                    foreach (JsonObject jsonObject in jsonObjects)
                    {
                        if (jsonObject == null) continue;
                        WallPost wallPost = GetPost(jsonObject);
                        if (wallPost == null) continue;
                        wallPosts.Add(wallPost);
                        wallPost = null;
                        TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1);
                    }
                }
            }
            catch { wallPosts = new List<WallPost>(); }
            return wallPosts;
        }
        #endregion

        #region Event Methods
        /// <summary>
        /// Handles every GetAsync completion on fb. Cancelled requests are dropped without notice,
        /// and failed ones go to AnalyzeFacebookException without calling the callback. Otherwise
        /// the result is parsed and handed to the WallPostCallback taken from the user state.
        /// </summary>
        private void Facebook_GetCompleted(object sender, FacebookApiEventArgs e)
        {

            if (e == null) return;
            if (e.Cancelled) return;
            if (e.Error != null)
            {
                AnalyzeFacebookException(e);
                return;
            }
            try
            {
                List<WallPost> wallPosts = new List<WallPost>();

                JsonObject jsonObjects = (JsonObject)e.GetResultData();

                if (jsonObjects != null)
                {
                    wallPosts = GetPosts(jsonObjects);
                }
                jsonObjects = null;

                // A user state that is not a WallPostCallback throws here and is reported through
                // OnErrorMessage.
                WallPostCallback callback = (WallPostCallback)e.UserState;

                if (callback == null)
                    return;

                callback(wallPosts, e.Error);

                wallPosts = null;             
            }
            catch (Exception ex)
            {                
                if (OnErrorMessage != null)
                    OnErrorMessage(ex.Message);
            }
        }

        /// <summary>
        /// Forwards a request error to OnErrorMessage. For an OAuth error it also clears the token
        /// and the initialized flag, so the query methods fail until Initialize runs again, and
        /// that Login will show the dialog.
        /// </summary>
        private void AnalyzeFacebookException(FacebookApiEventArgs e)
        {
            if (e == null) return;
            if (e.Error == null) return;
            try
            {
                // The exact-type comparison means subclasses of FacebookOAuthException do not
                // reset the session.
                if (e.Error.GetType().Equals(typeof(FacebookOAuthException)))
                {
                    _isInitialized = false;
                    accessToken = string.Empty;
                }

                if (OnErrorMessage != null)
                    OnErrorMessage(e.Error.Message);
            }
            catch { }
        }
        #endregion
    }
}

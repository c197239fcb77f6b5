// Stand-in for the Facebook SDK, which no registry serves: the members FacebookWrapper calls,
// asking the Graph API (JSON answers, read through Newtonsoft.Json into JsonObject and JsonArray).
// The API's address is a setting: appSettings "Facebook.BaseAddress", else the online service.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace Facebook
{
    public class FacebookClient
    {
        /// <summary>The service's address, ending in '/'.</summary>
        public static string BaseAddress = ConfigurationManager.AppSettings["Facebook.BaseAddress"] ?? "https://graph.facebook.com/";

        private readonly string accessToken;

        public FacebookClient() : this(null) { }

        public FacebookClient(string accessToken)
        {
            this.accessToken = accessToken;
        }

        public string AppId { get; set; }
        public string AppSecret { get; set; }

        /// <summary>The API version the paths are under, such as "v2.4".</summary>
        public string Version { get; set; }

        public event EventHandler<FacebookApiEventArgs> GetCompleted;

        /// <summary>The answer to the path, as JsonObject and JsonArray; an error answer throws.</summary>
        public object Get(string path, IDictionary<string, object> parameters = null)
        {
            Dictionary<string, object> query = new Dictionary<string, object>(parameters ?? new Dictionary<string, object>());
            if (!string.IsNullOrEmpty(accessToken)) query["access_token"] = accessToken;
            string url = BaseAddress + (string.IsNullOrEmpty(Version) ? "" : Version + "/") + path + "?"
                + string.Join("&", query.Select(p => p.Key + "=" + Uri.EscapeDataString(Convert.ToString(p.Value))));
            try
            {
                using (WebClient client = new WebClient { Encoding = System.Text.Encoding.UTF8 })
                    return ToJson(JToken.Parse(client.DownloadString(url)));
            }
            catch (WebException ex) when (ex.Response != null)
            {
                using (StreamReader reader = new StreamReader(ex.Response.GetResponseStream()))
                {
                    JToken error = JToken.Parse(reader.ReadToEnd())["error"];
                    if ((string)error["type"] == "OAuthException") throw new FacebookOAuthException((string)error["message"]);
                    throw new FacebookApiException((string)error["message"]);
                }
            }
        }

        /// <summary>Gets the path on a worker thread and raises GetCompleted with the answer and the user state.</summary>
        public void GetAsync(string path, IDictionary<string, object> parameters, object userState)
        {
            Task.Run(() =>
            {
                object result = null;
                Exception error = null;
                try { result = Get(path, parameters); }
                catch (Exception ex) { error = ex; }
                EventHandler<FacebookApiEventArgs> completed = GetCompleted;
                if (completed != null) completed(this, new FacebookApiEventArgs(result, error, userState));
            });
        }

        private static object ToJson(JToken token)
        {
            if (token is JObject o)
            {
                JsonObject result = new JsonObject();
                foreach (JProperty p in o.Properties()) result.Add(p.Name, ToJson(p.Value));
                return result;
            }
            if (token is JArray a)
            {
                JsonArray result = new JsonArray();
                result.AddRange(a.Select(ToJson));
                return result;
            }
            return ((JValue)token).Value;
        }
    }

    public class FacebookApiEventArgs : EventArgs
    {
        private readonly object result;

        public FacebookApiEventArgs(object result, Exception error, object userState)
        {
            this.result = result;
            Error = error;
            UserState = userState;
        }

        public bool Cancelled { get { return false; } }
        public Exception Error { get; private set; }
        public object UserState { get; private set; }

        public object GetResultData()
        {
            return result;
        }
    }

    /// <summary>A JSON object; its values can be read by position too.</summary>
    public class JsonObject : Dictionary<string, object>
    {
        public object this[int index]
        {
            get { return this.ElementAt(index).Value; }
        }
    }

    public class JsonArray : List<object> { }

    public class FacebookApiException : Exception
    {
        public FacebookApiException(string message) : base(message) { }
    }

    /// <summary>The service refused the access token.</summary>
    public class FacebookOAuthException : FacebookApiException
    {
        public FacebookOAuthException(string message) : base(message) { }
    }

    /// <summary>The outcome of a sign-in.</summary>
    public class FacebookOAuthResult
    {
        public bool IsSuccess { get; set; }
        public string AccessToken { get; set; }
        public string ErrorDescription { get; set; }
    }
}

namespace Facebook.Utility
{
    public static class DateHelper
    {
        /// <summary>The time in seconds since 1 January 1970 UTC.</summary>
        public static double ConvertDateToDouble(DateTime date)
        {
            return (date.ToUniversalTime() - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds;
        }
    }
}

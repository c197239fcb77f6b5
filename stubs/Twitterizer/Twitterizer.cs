// Stand-in for the Twitterizer library, which no registry serves: the members TwitterWrapper calls,
// asking the X (Twitter) REST API v1.1 (JSON answers, read through Newtonsoft.Json). The API's
// address is a setting: appSettings "Twitter.BaseAddress", else the online service.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.Net;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;
using Twitterizer.Entities;

namespace Twitterizer
{
    public static class TwitterApi
    {
        /// <summary>The service's address, ending in '/'; the API is at 1.1/ under it.</summary>
        public static string BaseAddress = ConfigurationManager.AppSettings["Twitter.BaseAddress"] ?? "https://api.twitter.com/";

        internal static JToken Get(string path)
        {
            using (WebClient client = new WebClient { Encoding = System.Text.Encoding.UTF8 })
                return JToken.Parse(client.DownloadString(BaseAddress + "1.1/" + path));
        }

        /// <summary>Runs the call on a worker thread and hands its answer, with the user data, to the callback.</summary>
        internal static IAsyncResult Async<T>(Func<T> call, Action<TwitterAsyncResponse<T>> callback, object userData)
        {
            return Task.Run(() =>
            {
                TwitterAsyncResponse<T> response = new TwitterAsyncResponse<T> { UserData = userData };
                try
                {
                    response.ResponseObject = call();
                    response.Result = RequestResult.Success;
                }
                catch (Exception ex)
                {
                    response.Result = RequestResult.Unknown;
                    response.ExceptionThrown = ex;
                    response.ErrorMessage = ex.Message;
                }
                callback(response);
            });
        }
    }

    public class OAuthTokens
    {
        public string AccessToken { get; set; }
        public string AccessTokenSecret { get; set; }
        public string ConsumerKey { get; set; }
        public string ConsumerSecret { get; set; }
    }

    /// <summary>The tokens a sign-in gives.</summary>
    public class OAuthTokenResponse
    {
        public string TokenSecret { get; set; }
    }

    public class OptionalProperties { }

    public enum RequestResult
    {
        Success,
        Unknown
    }

    public class TwitterResponse<T>
    {
        public T ResponseObject { get; internal set; }
    }

    public class TwitterAsyncResponse<T> : TwitterResponse<T>
    {
        public RequestResult Result { get; internal set; }
        public string ErrorMessage { get; internal set; }
        public Exception ExceptionThrown { get; internal set; }
        public object UserData { get; internal set; }
    }

    public class TwitterUser { }

    public static class TwitterUserAsync
    {
        public static IAsyncResult Show(OAuthTokens tokens, string userName, OptionalProperties options, TimeSpan timeout, Action<TwitterAsyncResponse<TwitterUser>> callback)
        {
            return TwitterApi.Async(() =>
            {
                TwitterApi.Get("users/show.json?screen_name=" + Uri.EscapeDataString(userName));
                return new TwitterUser();
            }, callback, null);
        }
    }

    public class SearchOptions
    {
        public decimal SinceId { get; set; }
        public DateTime SinceDate { get; set; }
        public int Count { get; set; }
    }

    public class TwitterSearchResult
    {
        public decimal Id { get; internal set; }
        public DateTime CreatedDate { get; internal set; }
        public string Text { get; internal set; }
        public string FromUserDisplayName { get; internal set; }
        public string FromUserScreenName { get; internal set; }
        public decimal FromUserId { get; internal set; }
        public string ProfileImageLocation { get; internal set; }
        public TwitterEntityCollection Entities { get; internal set; }
    }

    public class TwitterSearchResultCollection : List<TwitterSearchResult> { }

    public static class TwitterSearch
    {
        public static TwitterResponse<TwitterSearchResultCollection> Search(OAuthTokens tokens, string query, SearchOptions options)
        {
            JToken answer = TwitterApi.Get("search/tweets.json?q=" + Uri.EscapeDataString(query) + "&count=" + options.Count
                + (options.SinceId > 0 ? "&since_id=" + options.SinceId : "")
                + (options.SinceDate > DateTime.MinValue ? "&since=" + options.SinceDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) : ""));
            TwitterSearchResultCollection results = new TwitterSearchResultCollection();
            foreach (JToken status in answer["statuses"])
            {
                TwitterEntityCollection entities = new TwitterEntityCollection();
                foreach (JToken media in status["entities"]?["media"] ?? new JArray())
                    entities.Add(new TwitterMediaEntity
                    {
                        MediaType = (string)media["type"] == "photo" ? TwitterMediaEntity.MediaTypes.Photo : TwitterMediaEntity.MediaTypes.Unknown,
                        MediaUrl = (string)media["media_url"]
                    });
                results.Add(new TwitterSearchResult
                {
                    Id = (decimal)status["id"],
                    CreatedDate = DateTime.ParseExact((string)status["created_at"], "ddd MMM dd HH:mm:ss '+0000' yyyy", CultureInfo.InvariantCulture,
                        DateTimeStyles.AssumeUniversal | DateTimeStyles.AdjustToUniversal),
                    Text = (string)status["text"],
                    FromUserDisplayName = (string)status["user"]["name"],
                    FromUserScreenName = (string)status["user"]["screen_name"],
                    FromUserId = (decimal)status["user"]["id"],
                    ProfileImageLocation = (string)status["user"]["profile_image_url"],
                    Entities = entities
                });
            }
            return new TwitterResponse<TwitterSearchResultCollection> { ResponseObject = results };
        }
    }

    public static class TwitterSearchAsync
    {
        public static IAsyncResult Search(OAuthTokens tokens, string query, SearchOptions options, TimeSpan timeout, Action<TwitterAsyncResponse<TwitterSearchResultCollection>> callback, object userData = null)
        {
            return TwitterApi.Async(() => TwitterSearch.Search(tokens, query, options).ResponseObject, callback, userData);
        }
    }
}

namespace Twitterizer.Entities
{
    public class TwitterEntity { }

    public class TwitterEntityCollection : List<TwitterEntity> { }

    /// <summary>A picture or video in a post.</summary>
    public class TwitterMediaEntity : TwitterEntity
    {
        public enum MediaTypes
        {
            Unknown,
            Photo
        }

        public MediaTypes MediaType { get; internal set; }
        public string MediaUrl { get; internal set; }
    }
}

// Stand-in for the FlickrNet library, which no registry serves: the members FlickrWrapper calls,
// asking the Flickr REST API (JSON answers, read through Newtonsoft.Json). The API's address is a
// setting: appSettings "Flickr.BaseAddress", else the online service.
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Globalization;
using System.Net;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace FlickrNet
{
    public class Flickr
    {
        /// <summary>The service's address, ending in '/'; the REST API is at services/rest/ under it.</summary>
        public static string BaseAddress = ConfigurationManager.AppSettings["Flickr.BaseAddress"] ?? "https://api.flickr.com/";

        private readonly string apiKey, token;

        public Flickr(string apiKey, string sharedSecret, string token)
        {
            this.apiKey = apiKey;
            this.token = token;
        }

        /// <summary>Checks the token on a worker thread and hands the answer to the callback.</summary>
        public void AuthCheckTokenAsync(Action<FlickrResult<Auth>> callback)
        {
            Task.Run(() => callback(Call(null, () => new Auth { Token = (string)Method("flickr.auth.checkToken", "")["auth"]["token"]["_content"] })));
        }

        public PhotoCollection PhotosSearch(PhotoSearchOptions options)
        {
            JObject answer = Method("flickr.photos.search", "&tags=" + Uri.EscapeDataString(options.Tags ?? "")
                + "&per_page=" + options.PerPage + "&extras=date_taken,icon_server,url_s,url_m,url_l"
                + (options.MinTakenDate > DateTime.MinValue ? "&min_taken_date=" + options.MinTakenDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) : "")
                + (options.MaxTakenDate > DateTime.MinValue ? "&max_taken_date=" + options.MaxTakenDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) : ""));
            PhotoCollection photos = new PhotoCollection();
            foreach (JObject p in answer["photos"]["photo"])
            {
                string owner = (string)p["owner"];
                photos.Add(new Photo
                {
                    PhotoId = (string)p["id"],
                    Title = (string)p["title"],
                    UserId = owner,
                    DateTaken = DateTime.ParseExact((string)p["datetaken"], "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture),
                    SmallUrl = (string)p["url_s"],
                    MediumUrl = (string)p["url_m"],
                    LargeUrl = (string)p["url_l"],
                    UserBuddyIcon = (int?)p["iconserver"] > 0 ? BaseAddress + "buddyicons/" + owner + ".png" : null
                });
            }
            return photos;
        }

        /// <summary>Searches on a worker thread and hands the answer, with the user data, to the callback.</summary>
        public void PhotosInfoSearchAsync(PhotoSearchOptions options, Action<FlickrResult<PhotoCollection>> callback, object userData)
        {
            Task.Run(() => callback(Call(userData, () => PhotosSearch(options))));
        }

        private static FlickrResult<T> Call<T>(object userData, Func<T> call)
        {
            FlickrResult<T> result = new FlickrResult<T> { UserData = userData };
            try { result.Result = call(); }
            catch (Exception ex) { result.Error = ex; }
            return result;
        }

        /// <summary>The answer to the API method; a failed one throws with the service's message.</summary>
        private JObject Method(string method, string arguments)
        {
            using (WebClient client = new WebClient { Encoding = System.Text.Encoding.UTF8 })
            {
                JObject answer = JObject.Parse(client.DownloadString(BaseAddress + "services/rest/?method=" + method + "&api_key=" + Uri.EscapeDataString(apiKey)
                    + "&auth_token=" + Uri.EscapeDataString(token ?? "") + arguments + "&format=json&nojsoncallback=1"));
                if ((string)answer["stat"] != "ok") throw new FlickrApiException((string)answer["message"]);
                return answer;
            }
        }
    }

    public class FlickrApiException : Exception
    {
        public FlickrApiException(string message) : base(message) { }
    }

    public class FlickrResult<T>
    {
        public T Result { get; internal set; }
        public object UserData { get; internal set; }
        public Exception Error { get; internal set; }
        public bool HasError { get { return Error != null; } }
        public string ErrorMessage { get { return Error == null ? null : Error.Message; } }
    }

    public class Auth
    {
        public string Token { get; set; }
    }

    public class PhotoSearchOptions
    {
        public DateTime MinTakenDate { get; set; }
        public DateTime MaxTakenDate { get; set; }
        public string Tags { get; set; }
        public int PerPage { get; set; }
    }

    public class PhotoCollection : List<Photo> { }

    public class Photo
    {
        public string PhotoId { get; internal set; }
        public DateTime DateTaken { get; internal set; }
        public string Title { get; internal set; }
        public string UserId { get; internal set; }
        public string UserBuddyIcon { get; internal set; }
        public string LargeUrl { get; internal set; }
        public string MediumUrl { get; internal set; }
        public string SmallUrl { get; internal set; }
    }
}

/*
 * Wraps Flickr photo search behind a login step and two search entry points, converting FlickrNet
 * photos into the application's own Photo objects. Initialize runs Login, which either reuses a
 * supplied access token or shows a login dialog, then starts an asynchronous token check whose
 * callback sets the initialized flag, stores the Auth result and raises Connected. Both searches
 * need that flag and a stored Auth, so searching only works after the token check has succeeded.
 * Results from either search pass through the shared conversion helpers, which drop entries that
 * cannot be converted.
 */
using System.Windows.Forms;
using System;
using TelneRel;
using TelneRel.Functions.SystemInfo;
using FlickrNet;
using System.Collections.Generic;

namespace FlickrWrapper
{
   public class Wrapper:IDisposable
   {

       private const string key = "YOUR_FLICKR_API_KEY";
       private const string secret = "YOUR_FLICKR_API_SECRET";

       /// <summary>
       /// Receives the converted photos and the error from an asynchronous search; on failure the
       /// list is empty.
       /// </summary>
       public delegate void FlickrCallback(List<Photo> photos, Exception ex);
       public delegate void FlickrErrorMessage(string sMessage);

       /// <summary>
       /// Set only by LoginCallback after a successful token check, and reset at the start of each
       /// Initialize.
       /// </summary>
       private bool _isInitialized=false;
       private Auth oauth=null;
       private string _accessToken;

       public event EventHandler Connected;
       public event FlickrErrorMessage OnErrorMessage;


       public Wrapper()
       {
     
       }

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

       /// <summary>
       /// Returns true once the token check has been started, not when it has finished; callers
       /// should wait for Connected before searching.
       /// </summary>
       public bool Initialize(string email, string pwd, string sAccessToken)
       {
           _isInitialized = false;

           _accessToken = sAccessToken;

           // A non-empty sAccessToken makes Login return true without showing the dialog, so the
           // token check below decides whether it is valid.
           if (!Login(email, pwd))
           {
               return false;
           }

           Flickr flickr = new Flickr(key, secret, _accessToken);

           // Completion arrives in LoginCallback, which sets _isInitialized and oauth.
           flickr.AuthCheckTokenAsync(LoginCallback);

           flickr = null;

           return true;
       }

       public bool Login(string email, string pwd)
       {
           bool bResult = false;

           // When a token is already held, bResult is still false here, so this returns true.
           if (!string.IsNullOrEmpty(_accessToken))
           {
               return !bResult;
           }

           using (FlickrLoginDialog login = new FlickrLoginDialog(email, pwd, key, secret))
           {
               login.ShowDialog();

               if (login.FlickAuth != null)
               {
                   oauth = login.FlickAuth;

                   _accessToken = oauth.Token;

                   // The dialog counts as a successful login only if it produced an Auth with a
                   // non-empty token.
                   bResult = !string.IsNullOrEmpty(_accessToken);
               }
               else
                   oauth = null;

           }

           return bResult;
       }

       public bool Logoff()
       {
           return true;
       }

       /// <summary>
       /// Clears the token, so a later Login shows the dialog again.
       /// </summary>
       public void Dispose()
       {
           Logoff();

           _accessToken = string.Empty;
       }

       /// <summary>
       /// Returns false without searching if not initialized, if no Auth is stored, or if query is
       /// null or empty; true only means the search was started.
       /// </summary>
       public bool GetPhotosAsync(DateTime dtFrom, DateTime dtTo, int iLimit, string query, FlickrCallback callback)
       {
           if (!_isInitialized)
           {
               return false;
           }

           if (oauth == null)
           {
               return false;
           }

           if (string.IsNullOrEmpty(query))
           {
               return false;
           }
           
           PhotoSearchOptions options = new PhotoSearchOptions{MinTakenDate = dtFrom, MaxTakenDate = dtTo, Tags = query, PerPage = iLimit};

           Flickr flickr = new Flickr(key, secret, _accessToken);

           // The caller's callback travels as user data and is read back in SearchCallback.
           flickr.PhotosInfoSearchAsync(options, SearchCallback, callback);

           flickr = null;

           return true;
       }

       /// <summary>
       /// Blocking version of the search; any failed precondition or a null response gives an empty
       /// list. Unlike the asynchronous version, only a null query is rejected here, so an empty
       /// string is searched.
       /// </summary>
       public List<Photo> GetPhotos(DateTime dtFrom, DateTime dtTo, int iLimit, string query)
       {
           List<Photo> result = new List<Photo>();

           if(!_isInitialized)
               return result;

           if (oauth == null)
           {
               return result;
           }

           if (query == null)
           {
               return result;
           }

           PhotoSearchOptions options = new PhotoSearchOptions { MinTakenDate = dtFrom, MaxTakenDate = dtTo, Tags = query, PerPage = iLimit };

           Flickr flickr = new Flickr(key, secret, _accessToken);


           PhotoCollection collection = flickr.PhotosSearch(options);

           if (collection == null)
               return result;

           flickr = null;
           result = GetPhotos(collection);

           return result;
       }
              

       /// <summary>
       /// A null result or an error leaves the wrapper uninitialized; OnErrorMessage is raised only
       /// when the error has a non-empty message.
       /// </summary>
       private void LoginCallback(FlickrResult<Auth> res)
       {
           if (null == res)
           {
               _isInitialized = false;
               return;
           }

           if (res.HasError)
           {
               _isInitialized = false;

               if (string.IsNullOrEmpty(res.ErrorMessage))
               {
                   return;
               }

               if (OnErrorMessage != null)
                   OnErrorMessage(res.ErrorMessage);
               return;
           }

           oauth = res.Result;
           _isInitialized = true;

           if (Connected != null)
               Connected(this, new EventArgs());

       }
       private void SearchCallback(FlickrResult<PhotoCollection> res)
       {
           if (null == res)
           {
               return;
           }

           // On error the caller still gets a call, with an empty list and the exception, before
           // any error message event.
           if (res.HasError)
           {
               FlickrCallback errorCallback = res.UserData as FlickrCallback;

               if (null != errorCallback)
                   errorCallback(new List<Photo>(), res.Error);

               if (string.IsNullOrEmpty(res.ErrorMessage))
               {
                   return;
               }

               if (OnErrorMessage != null)
                   OnErrorMessage(res.ErrorMessage);

               return;
           }

           if (null == res)
           {
               return;
           }

           List<Photo> list = GetPhotos(res.Result);

           // This direct cast throws if the user data is something other than a FlickrCallback.
           FlickrCallback callback = (FlickrCallback)res.UserData;

           if (null == callback)
           {
               return;
           }

           callback(list, res.Error);
       }


      /// <summary>
      /// Returns null when the photo has no large, medium or small URL, or when any step throws,
      /// such as building the buddy icon Uri or loading its image.
      /// </summary>
      private Photo GetPhoto(FlickrNet.Photo p)
      {
          Photo result = null;

          if(null==p)
              return result;

          try
          {
              if (string.IsNullOrEmpty(p.LargeUrl) && string.IsNullOrEmpty(p.MediumUrl) && string.IsNullOrEmpty(p.SmallUrl))
              {
                  return result;
              }

              result = new Photo();

              result.Id = p.PhotoId;

              result.Datetime = p.DateTaken;

              result.Title = p.Title;

              result.UserId = p.UserId;

              if(false==string.IsNullOrEmpty(p.UserBuddyIcon))
                  result.Picture = ImageHelper.GetImage(new Uri(p.UserBuddyIcon));

              // Prefers the largest available size: with LargeUrl empty and MediumUrl set, URL
              // ends up as the medium URL.
              result.URL = p.LargeUrl;

              if(string.IsNullOrEmpty(result.URL))
                  result.URL = p.MediumUrl;

              if (string.IsNullOrEmpty(result.URL))
                  result.URL = p.SmallUrl;

          }
          catch
          {
              result = null;
          }

          return result;
      }
      /// <summary>
      /// Null entries and photos that GetPhoto rejects are skipped; an exception anywhere discards
      /// the photos gathered so far and returns an empty list.
      /// </summary>
      private List<Photo> GetPhotos(PhotoCollection result)
      {
          List<Photo> list = new List<Photo>();

          if (null == result)
              return list;

          try
          {
              if (null == result)
              {
                  return list;
              }

              for (int i = 0; i < result.Count; i++)
              {
                  FlickrNet.Photo flickr = result[i];

                  if (null == flickr)
                      continue;

                  Photo p = GetPhoto(flickr);

                  if (p == null)
                      continue;

                  list.Add(p);

                  flickr = null;
                  p = null;
                  // Called once after each photo that is added to the list.
                  TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1);
              }
          }
          catch
          {
              list = new List<Photo>();
          }

          return list;

      }


    }
}

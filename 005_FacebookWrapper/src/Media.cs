using System;
using Facebook;
using TelneRel;

namespace FacebookWrapper
{
    /// <summary>An attachment's media, of the type its MediaAttribute names; the wrapper creates one for each type it finds.</summary>
    public abstract class Media
    {
        public string Id { get; set; }

        /// <summary>Reads the attachment's "media" object.</summary>
        public abstract void Set(JsonObject media);
    }

    /// <summary>Names the attachment type ("photo", …) a Media class takes.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class MediaAttribute : Attribute
    {
        public MediaAttribute(string mediaType)
        {
            MediaType = mediaType;
        }

        public string MediaType { get; private set; }
    }
}

namespace FacebookWrapper.ObjectModel
{
    /// <summary>A photo attached to a post, downloaded.</summary>
    [Media("photo")]
    public class Photo : Media
    {
        public System.Drawing.Image Image { get; private set; }

        public override void Set(JsonObject media)
        {
            Image = ImageHelper.GetImage(new Uri(Convert.ToString(((JsonObject)media["image"])["src"])));
        }
    }
}

using System;
using TelneRel;
using Twitterizer.Entities;

namespace TwitterWrapper
{
    /// <summary>A post's media, of the kind its MediaAttribute names; the wrapper creates one for each kind it finds.</summary>
    public abstract class Media
    {
        public abstract void Set(TwitterMediaEntity entity);
    }

    /// <summary>Names the kind of post media a Media class takes.</summary>
    [AttributeUsage(AttributeTargets.Class)]
    public class MediaAttribute : Attribute
    {
        public MediaAttribute(TwitterMediaEntity.MediaTypes mediaType)
        {
            MediaType = mediaType;
        }

        public TwitterMediaEntity.MediaTypes MediaType { get; private set; }
    }

    /// <summary>A photo in a post, downloaded.</summary>
    [Media(TwitterMediaEntity.MediaTypes.Photo)]
    public class Photo : Media
    {
        public System.Drawing.Image Image { get; private set; }

        public override void Set(TwitterMediaEntity entity)
        {
            Image = ImageHelper.GetImage(new Uri(entity.MediaUrl));
        }
    }
}

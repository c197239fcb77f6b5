/*
 * Wraps an image message as media: the base class fills the identifier, source name and preview
 * bytes, then the source gets a .jpg suffix.
 */
using LineSharp.Common;

namespace LineWrapper {
    [MediaAttribute(ContentType.Image)]
    public class Photo : Media {
        public int Width { get; set; }
        public int Height { get; set; }
        public Photo() : base() {}
        internal override void Set(LineSharp.Common.Message obj) {
            base.Set(obj);                      // set media to send

            if (obj == null) return;
            // Same guard as the base, so no suffix is added when the base skipped the message.
            if (!obj.HasContent && obj.ContentPreview == null) return;
            Source += ".jpg";
        }
    }
}

/*
 * Wraps a video message as media: the base class fills the identifier, source name and preview
 * bytes, then the source gets a .mov suffix.
 */
using LineSharp.Common;

namespace LineWrapper {
    [MediaAttribute(ContentType.Video)]
    public class Video : Media {
        public int Width { get; set; }
        public int Height { get; set; }
        public Video() : base() {}
        internal override void Set(LineSharp.Common.Message obj) {
            base.Set(obj);                      // set media to send

            if (obj == null) return;
            // Same guard as the base, so no suffix is added when the base skipped the message.
            if (!obj.HasContent && obj.ContentPreview == null) return;
            Source += ".mov";
        }
    }
}

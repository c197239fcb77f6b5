/*
 * Wraps an audio message as media: the base class fills the identifier, source name and preview
 * bytes, then the source gets an .mp3 suffix.
 */
using LineSharp.Common;

namespace LineWrapper {
    [MediaAttribute(ContentType.Audio)]
    public class Audio : Media {
        public int Size { get; set; }
        public Audio() : base() {}
        internal override void Set(LineSharp.Common.Message obj) {
            base.Set(obj);                      // set media to send

            if (obj == null) return;
            // Same guard as the base, so no suffix is added when the base skipped the message.
            if (!obj.HasContent && obj.ContentPreview == null) return;
            Source += ".mp3";
        }
    }
}

/*
 * Base for message media. Set copies an incoming message's content type and id into a shared
 * identifier and source name, and its preview bytes into Data. Subclasses call it first and then
 * append a file extension to Source. MediaAttribute tags each subclass with the content type it
 * handles.
 */
using LineSharp.Common;

namespace LineWrapper {
    public abstract class Media {
        public string Guid { get; set; }
        public string Source { get; set; }
        public byte[] Data { get; set; }
        public Media() {
            this.Guid = string.Empty;
            this.Source = string.Empty;
            this.Data = null;
        }
        internal virtual void Set(LineSharp.Common.Message obj) {
            if (obj == null) return;
            if (!obj.HasContent && obj.ContentPreview == null) return;
            try {
                // For example, an image message with id 42 gives Guid and Source "Image_42".
                this.Guid = obj.ContentType.ToString() + "_" + obj.MessageId;
                this.Source = this.Guid;
                this.Data = obj.ContentPreview;
            } catch { }
        }
    }
    public class MediaAttribute : System.Attribute {
        public LineSharp.Common.ContentType MediaType { get; set; }

        public MediaAttribute(LineSharp.Common.ContentType content) {
            this.MediaType = content;
        }
    }
}

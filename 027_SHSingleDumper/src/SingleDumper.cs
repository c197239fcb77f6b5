using System;
using System.Drawing;
using System.IO;
using System.Text;
using SHSingleDumper.Properties;
using SocialHubLibrary;

namespace SHSingleDumper
{
    /// <summary>
    /// Class implemented to save content of a Social Hub output in a single file.
    /// </summary>
    [Serializable]
    public class SingleDumper : AbstractTarget
    {
        #region Private Member
        
        /// <summary>
        /// The color of the output.
        /// </summary>
        private Color _color = Color.Transparent;

        /// <summary>
        /// The image representing the output.
        /// </summary>
        private Image _avatar = null;

        /// <summary>
        /// The code page of the encoding of the file.
        /// </summary>
        private int _codePageEncoding = 1252;

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the name to display.
        /// </summary>
        public override string Name { get; set; }

        /// <summary>
        /// Gets or sets the color of the output.
        /// </summary>
        public override Color Color 
        { 
            get { return _color; } 
            set { _color = value; } 
        }

        /// <summary>
        /// Gets or sets the avatar of the output.
        /// </summary>
        public override Image Avatar 
        { 
            get { return _avatar; } 
            set { _avatar = value; } 
        }

        /// <summary>
        /// Gets or sets the folder where dumped information will be saved.
        /// </summary>
        public string TargetDir { get; set; }

        /// <summary>
        /// Gets or sets the extension of the file where dumped information will be saved.
        /// </summary>
        public string FileExtension { get; set; }

        /// <summary>
        /// Gets or sets the code page of the encoding of the file where dumped information will be saved.
        /// </summary>
        public int CodePageEnconding 
        {
            // Read only when a message is written, through Encoding.GetEncoding. An unknown code
            // page throws there, so ParseMessage returns false.
            get { return _codePageEncoding; }
            set { _codePageEncoding = value; }
        }

        /// <summary>
        /// Gets or sets the value indicating if the sender must be written before the message.
        /// </summary>
        public bool DumpSender { get; set; }

        /// <summary>
        /// Gets or sets the value indicating if the images must be saved.
        /// </summary>
        public bool DumpImage { get; set; }

        /// <summary>
        /// Gets or sets the value indicating if the message must enclosed with xml flags.
        /// </summary>
        public bool CGFormat { get; set; }

        #endregion

        #region Constructor & Destructor

        /// <summary>
        /// The constructor.
        /// </summary>
        public SingleDumper()
        {
            // Set the image representing the output
            _avatar = Resources.pencil;

            // Set the name
            this.Name = PluginSingleton.GetDefaultName(this.GetKey());

            // Set the target directory
            this.TargetDir = PluginSingleton.Instance.DownloadPath;

            // Set the file extension
            FileExtension = ".txt";

            // Set the encoding
            _codePageEncoding = 1252;

            // dump image
            DumpImage = true;

            // dump sender
            DumpSender = true;

            // dump message with a specific format for HUD
            CGFormat = false;
        }

        /// <summary>
        /// The destructor.
        /// </summary>
        ~SingleDumper()
        {
            // Disposes whatever image Avatar holds at that moment, including one assigned through
            // the setter.
            if (_avatar != null)
                _avatar.Dispose();
            _avatar = null;
        }

        #endregion

        #region ITarget Members

        /// <summary>
        /// Value to display in the user interface.
        /// </summary>
        /// <returns>Value to display in the user interface.</returns>
        public override string ToDisplay()
        {
            // For example, Name "Chat" and an empty TargetDir give "SingleDumper - Chat". A folder
            // is appended only when set.
            StringBuilder builder = new StringBuilder(this.GetKey());
            builder.Append(" - ").Append(this.Name);

            if (!string.IsNullOrEmpty(this.TargetDir))
                builder.Append(" - ").Append(this.TargetDir);

            return builder.ToString();
        }

        /// <summary>
        /// ITarget plugin key.
        /// </summary>
        /// <returns>ITarget plugin key.</returns>
        public override string GetKey()
        {
            // This key also seeds the default name in the constructor and fills the panel title.
            return "SingleDumper";
        }

        /// <summary>
        /// ITarget plugin parsing message.
        /// </summary>
        /// <param name="sender">Source plugin.</param>
        /// <param name="message">Message object to parse.</param>
        /// <param name="sentMessage">Message object to return.</param>
        /// <returns>True if the message has been parsed, false otherwise.</returns>
        public override bool ParseMessage(ISource sender, IMessage message, out IMessage sentMessage)
        {
            // Every early return reports false and leaves sentMessage null. Only success reaches
            // the base class.
            bool parse = false;
            sentMessage = null;

            // check message
            if (sender == null) return parse;

            // check message
            if (message == null) return parse;

            // check properties
            if (string.IsNullOrEmpty(this.TargetDir)) return parse;

            // A missing folder returns false without throwing.
            try
            {
                // check the target directory
                if (!Directory.Exists(this.TargetDir)) return parse;

                // When the source hides the body, nothing is written, but the message is still
                // marked sent and passed to the base class.
                if (!sender.HideBody)
                {
                    // gets the body of the message
                    string body = message.Body;
                    // An empty original body stops here even when BodyModified is set, because the
                    // modified text is only looked at afterwards.
                    if (string.IsNullOrEmpty(body)) return parse;

                    // check if body has been modified
                    if (!string.IsNullOrEmpty(message.BodyModified)) body = message.BodyModified;
                    
                    // Generate the filename to save the message
                    string filename = Path.Combine(this.TargetDir, this.Name + this.FileExtension);

                    // Prepare the output
                    StringBuilder builder = new StringBuilder();

                    // If sender will be dumped and not hided
                    if (!sender.HideSender && this.DumpSender)
                        builder.Append(message.Sender).AppendLine();

                    // Prepare the output
                    if (this.CGFormat)
                    {
                        // Gives "<text>", the body, a newline, then "</text>" with no trailing
                        // newline. The sender line stays outside the tags.
                        builder.Append("<text>");
                        builder.AppendLine(body);
                        builder.Append("</text>");
                    }
                    else
                    {
                        builder.AppendLine(body);
                    }

                    // Overwrites the file on each message, so it holds only the latest one. The
                    // extension is appended as typed: Name "Chat" with ".txt" gives Chat.txt, and
                    // "txt" would give Chattxt.
                    System.IO.File.WriteAllText(filename, builder.ToString(), Encoding.GetEncoding(_codePageEncoding));
                    builder = null;

                    if(!sender.HideImage && DumpImage)
                    {
                        // The image name ignores FileExtension and is always Name plus ".jpg", so
                        // it is overwritten on each message too. Whether it was saved does not
                        // change the result unless the call throws.
                        bool saved = SaveAttachmentImage(sender, message, Path.Combine(this.TargetDir, this.Name + ".jpg"));
                    }
                }

                // Marks the message sent before the base call. An exception anywhere above leaves
                // it unmarked and returns false.
                message.Sent = true;
                parse = message.Sent;
            }
            catch
            {
                parse = false;
            }

            // The base class is called only after a successful write or a hidden body.
            if (parse)
                return base.ParseMessage(sender, message, out sentMessage);

            return parse;
        }

        #endregion
    }
}

/*
 * A serializable target plugin that writes each incoming message into a configured directory, with
 * an optional attached image saved beside it as a .jpg. ParseMessage builds a base file name from
 * the source's TcpCommand and the message id, then writes either a bracketed text snippet
 * (CGFormat) or an XML document in the chosen code page. On success it marks the message sent and
 * returns the result of the base class's ParseMessage. The WithdrawsMessage overloads collect the
 * distinct commands of the messages held in Sent and delete every entry in TargetDir whose name
 * starts with that command and an underscore.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Drawing;
using System.Windows.Forms;

using System.Xml.Linq;

using SocialHubLibrary;

using TelneRel;
using TelneRel.Functions.Date;

namespace SHDumperFolder {
    [Serializable]
    public class DumperFolder : AbstractTarget {
        #region Members

        private Color _color = Color.Transparent;
        private Image _avatar = null;
        /// <summary>
        /// Code page number passed to Encoding.GetEncoding by both output formats; an id the
        /// platform does not know makes GetEncoding throw, which ParseMessage's catch turns into a
        /// false result.
        /// </summary>
        private int _codePageEncoding = 1252;

        #endregion

        #region Properties

        public override string Name { get; set; }
        public override Color Color {
            get { return _color; }
            set { _color = value; }
        }
        public override Image Avatar {
            get { return _avatar; }
            set { _avatar = value; }
        }

        public string TargetDir { get; set; }
        public string FileExtension { get; set; }
        public int CodePageEnconding {
            get { return _codePageEncoding; }
            set { _codePageEncoding = value; }
        }
        /// <summary>
        /// When true, ParseMessage writes the bracketed text form instead of an XML document.
        /// </summary>
        public bool CGFormat { get; set; }

        #endregion

        #region Constructor | Destructor

        public DumperFolder()
            : base() {
            _avatar = Properties.Resources.folder;
            // The default name is derived from GetKey, which returns a constant and so is usable
            // inside the constructor.
            this.Name = PluginSingleton.GetDefaultName(GetKey());
            // ParseMessage and both WithdrawsMessage overloads that scan the disk return false
            // when this directory is empty or does not exist.
            this.TargetDir = PluginSingleton.Instance.DownloadPath;
            this.FileExtension = ".xml";
            _codePageEncoding = 1252;
            this.CGFormat = false;
        }

        /// <summary>
        /// The Avatar setter only replaces the field, so an image assigned through it is disposed
        /// here as well.
        /// </summary>
        ~DumperFolder() {
            if (_avatar != null)
                _avatar.Dispose();
            _avatar = null;
        }

        #endregion

        #region Serialization Methods

        /// <summary>
        /// Example: Name "Out" and TargetDir "C:\o" give "DumperFolder - Out - C:\o"; the directory
        /// part is dropped when TargetDir is null or empty.
        /// </summary>
        public override string ToDisplay() {
            StringBuilder display = new StringBuilder(GetKey());
            display.Append(" - ").Append(this.Name);
            if (!string.IsNullOrEmpty(this.TargetDir))
                display.Append(" - ").Append(this.TargetDir);
            return display.ToString();
        }

        #endregion

        #region Interface Methods

        public override string GetKey() {
            return "DumperFolder";
        }

        /// <summary>
        /// Returns false without writing when sender or message is null, TargetDir is empty or
        /// missing, or a shown body is empty; any exception also gives false. Otherwise
        /// message.Sent is set and both the return value and sentMessage come from the base
        /// implementation.
        /// </summary>
        public override bool ParseMessage(ISource sender, IMessage message, out IMessage sentMessage) {
            bool result = false;
            sentMessage = null;

            if (sender == null) return result;
            if (message == null) return result;
            if (string.IsNullOrEmpty(this.TargetDir)) return result;

            try {
                if (!Directory.Exists(this.TargetDir)) return result;
                string filename = string.Empty;
                string guid = message.Id;
                // The fallback id keeps the file name from ending in a bare underscore when the
                // message has no id.
                if (string.IsNullOrEmpty(guid))
                    guid = new TelneRel.NWGuid().Value;

                // Example: TcpCommand "tw" and id "abc" give TargetDir\tw_abc, so the image is
                // tw_abc.jpg and the text is tw_abc plus FileExtension; the "tw_*" pattern used by
                // WithdrawsMessage matches both.
                filename = Path.Combine(this.TargetDir, sender.TcpCommand + "_" + guid);
                bool isImageSaved = false;
                // When the image is hidden, isImageSaved stays false and neither format references
                // an image.
                if (!sender.HideImage)
                    isImageSaved = SaveAttachmentImage(sender, message, filename + ".jpg");

                if (!sender.HideBody) {
                    string body = message.Body;
                    // This exit happens after the image step, so an image saved above stays on
                    // disk while the message is not marked sent.
                    if (string.IsNullOrEmpty(body)) return result;
                    // The emptiness check applies to the original Body only; a non-empty
                    // BodyModified then replaces it.
                    if (!string.IsNullOrEmpty(message.BodyModified)) body = message.BodyModified;

                    string sentby = string.Empty;
                    // With the sender hidden, sentby stays empty: CGFormat omits the name line and
                    // the XML writes an empty Name element.
                    if (!sender.HideSender) sentby = message.Sender;

                    // Example: guid "abc", file "D:\o\tw_abc", sender "Ann" and body "Hi" with a
                    // saved image give "[[abc:D:\o\tw_abc.jpg]]<text>Ann<br>Hi</text>"; name and
                    // body are appended without escaping.
                    if (this.CGFormat) {
                        StringBuilder xml = new StringBuilder();
                        if (isImageSaved)
                            xml.Append("[[").Append(guid).Append(":").Append(filename).Append(".jpg").Append("]]");
                        xml.Append("<text>");
                        if (!string.IsNullOrEmpty(sentby))
                            xml.Append(sentby).Append("<br>");
                        xml.Append(body);
                        xml.Append("</text>");
                        File.WriteAllText(filename + this.FileExtension, xml.ToString(), Encoding.GetEncoding(_codePageEncoding));
                        xml = null;
                    } else {
                        XDocument xdoc = null;
                        if (isImageSaved) {
                            // The root element is named after the sender's runtime type; if the
                            // sender does not implement IPlugin the cast throws and the catch
                            // below returns false.
                            xdoc = new XDocument(
                                new XDeclaration("1.0", Encoding.GetEncoding(_codePageEncoding).WebName, "yes"),
                                new XElement(sender.GetType().Name,
                                    new XElement("Source", ((IPlugin)sender).Name),
                                    new XElement("Name", sentby),
                                    new XElement("Message", body),
                                    new XElement("ReceivedDate", LibDate.DateTimeToString(message.ReceivedDatetime, "_")),
                                new XElement("ImagePath", filename + ".jpg")));
                        }
                        else {
                            // Same document as above, without the ImagePath element.
                            xdoc = new XDocument(
                                new XDeclaration("1.0", Encoding.GetEncoding(_codePageEncoding).WebName, "yes"),
                                new XElement(sender.GetType().Name,
                                    new XElement("Source", ((IPlugin)sender).Name),
                                    new XElement("Name", sentby),
                                    new XElement("Message", body),
                                    new XElement("ReceivedDate", LibDate.DateTimeToString(message.ReceivedDatetime, "_"))));
                        }
                        if (xdoc != null)
                            xdoc.Save(filename + this.FileExtension);
                        xdoc = null;
                    }
                }
                // Also reached when the body is hidden, in which case at most the image was
                // written.
                message.Sent = true;
                result = message.Sent;
            }
            catch {
                result = false;
            }

            // The base implementation runs only after a successful write.
            if (result)
                return base.ParseMessage(sender, message, out sentMessage);
            return result;
        }

        /// <summary>
        /// Removes the files of every command found in Sent, not only those of particular messages.
        /// </summary>
        public override bool WithdrawsMessage() {
            bool result = false;
            if (this.Sent == null) return result;
            if (string.IsNullOrEmpty(this.TargetDir)) return result;

            try {
                if (!Directory.Exists(this.TargetDir)) return result;
                DirectoryInfo dinfo = new DirectoryInfo(this.TargetDir);
                List<string> cmds = new List<string>();
                for (int i = 0; i < this.Sent.Count; i++) {
                    IMessage message = this.Sent[i];
                    if (message == null) continue;
                    ISource source = message.GetSource();
                    message = null;
                    if (source == null) continue;
                    string cmd = source.TcpCommand;
                    source = null;
                    if (string.IsNullOrEmpty(cmd)) continue;
                    if (cmds.Contains(cmd)) continue;
                    // Contains is case-sensitive, so commands differing only in case are each
                    // searched.
                    cmds.Add(cmd);
                }
                
                List<FileSystemInfo> sorted = new List<FileSystemInfo>();
                for (int i = 0; i < cmds.Count; i++) {
                    string cmd = cmds[i];
                    if (string.IsNullOrEmpty(cmd)) continue;
                    // Matches every file or folder directly in TargetDir whose name starts with
                    // the command and an underscore, including the ".jpg" images.
                    FileSystemInfo[] partial = dinfo.GetFileSystemInfos(cmd + "_*", SearchOption.TopDirectoryOnly);
                    if (partial == null) continue;
                    sorted.AddRange(partial);
                    partial = null;
                }

                // Each deletion is isolated: an entry that vanished is skipped, a failed delete is
                // ignored, and the method still returns true.
                foreach (FileSystemInfo sysinfo in sorted) {
                    try {
                        if (!sysinfo.Exists)
                            continue;
                        sysinfo.Delete();
                    }
                    catch {
                    }
                }
                sorted = null;
                cmds = null;
                result = true;
            }
            catch {
                result = false;
            }
            finally {
            }
            return result;
        }

        /// <summary>
        /// Same flow as the overload above, restricted to commands equal to sourceCommand ignoring
        /// case; the search pattern uses the casing stored on the source.
        /// </summary>
        public override bool WithdrawsMessage(string sourceCommand) {
            bool result = false;
            if (this.Sent == null) return result;
            if (string.IsNullOrEmpty(this.TargetDir)) return result;

            try {
                if (!Directory.Exists(this.TargetDir)) return result;
                DirectoryInfo dinfo = new DirectoryInfo(this.TargetDir);
                List<string> cmds = new List<string>();
                for (int i = 0; i < this.Sent.Count; i++) {
                    IMessage message = this.Sent[i];
                    if (message == null) continue;
                    ISource source = message.GetSource();
                    message = null;
                    if (source == null) continue;
                    string cmd = source.TcpCommand;
                    source = null;
                    if (string.IsNullOrEmpty(cmd)) continue;
                    // A null or unmatched sourceCommand leaves cmds empty, so nothing is deleted
                    // and the result is still true.
                    if (string.Compare(cmd, sourceCommand, true) != 0) continue;
                    if (cmds.Contains(cmd)) continue;
                    cmds.Add(cmd);
                }

                List<FileSystemInfo> sorted = new List<FileSystemInfo>();
                for (int i = 0; i < cmds.Count; i++) {
                    string cmd = cmds[i];
                    if (string.IsNullOrEmpty(cmd)) continue;
                    FileSystemInfo[] partial = dinfo.GetFileSystemInfos(cmd + "_*", SearchOption.TopDirectoryOnly);
                    if (partial == null) continue;
                    sorted.AddRange(partial);
                    partial = null;
                }

                foreach (FileSystemInfo sysinfo in sorted) {
                    try {
                        if (!sysinfo.Exists)
                            continue;
                        sysinfo.Delete();
                    }
                    catch {
                    }
                }
                sorted = null;
                cmds = null;
                result = true;
            }
            catch {
                result = false;
            }
            finally {
            }
            return result;
        }

        /// <summary>
        /// Touches no files; returns true whenever Sent and message are both non-null.
        /// </summary>
        public override bool WithdrawsMessage(IMessage message) {
            bool result = false;
            if (this.Sent == null) return result;
            if (message == null) return result;
            result = true;
            return result;
        }

        #endregion
    }
}

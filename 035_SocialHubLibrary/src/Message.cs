/*
 * Holds one social message as a bindable object. Most settable properties store the new value,
 * return early when it equals the old one, and then raise PropertyChanged with the property's
 * name. SetSource and SetTarget keep the source and target objects and copy their avatar and name
 * into properties that only those methods can set. The attachment's ParentGuid is rebuilt from
 * SourceName and Sender whenever either of them, or the attachment itself, changes. Clone builds
 * the copy through the same setters, so the copy's attachment ends up tagged consistently.
 */
using System;
using System.ComponentModel;

using TelneRel;

namespace SocialHubLibrary
{
    [Bindable(true)]
    public class Message : IMessage, ICloneable, INotifyPropertyChanged
    {
        /// <summary>
        /// Raised only after a value really changes; Id, ExtraData and Guid never raise it, so
        /// bindings do not see changes to those.
        /// </summary>
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Kept whole so GetSource and Clone can hand on the same object; only its Avatar and Name
        /// are mirrored into bindable properties.
        /// </summary>
        private ISource _source = null;
        private ITarget _target = null;

        /// <summary>
        /// Assigned once in the constructor and never copied, so a clone always gets its own new
        /// NWGuid.
        /// </summary>
        private NWGuid _guid;

        public NWGuid Guid
        {
            get { return _guid; }
        }

        /// <summary>
        /// Unlike the other string properties, this setter neither compares nor notifies.
        /// </summary>
        private string _id = string.Empty;
        public string Id
        {
            get { return _id; }
            set { _id = value; }
        }

        private string _sender = string.Empty;
        public string Sender
        {
            get { return _sender; }
            set
            {
                // String.Compare returns 0 for equal strings and for two nulls, so repeated
                // assignments exit here without side effects.
                if (String.Compare(_sender, value) == 0) return;
                _sender = value;
                // Sender is part of the attachment's ParentGuid, so the tag is refreshed before
                // listeners are told about the change.
                SetAttachmentParent();
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("Sender"));
            }
        }

        private System.Drawing.Image _picture;
        public System.Drawing.Image Picture
        {
            get
            {
                return _picture;
            }
            set
            {
                // This is reference equality, so a different Image instance with identical pixels
                // still counts as a change.
                if (_picture == value) return;
                _picture = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("Picture"));
            }
        }

        private IMultiMedia _mm;
        public IMultiMedia Attachment
        {
            get
            {
                return _mm;
            }
            set
            {
                if (_mm == value) return;
                _mm = value;
                // A newly assigned attachment is tagged at once from the current SourceName and
                // Sender.
                SetAttachmentParent();
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("Attachment"));
            }
        }

        private string _body = string.Empty;
        public string Body
        {
            get { return _body; }
            set
            {
                if (String.Compare(_body, value) == 0) return;
                _body = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("Body"));
            }
        }

        private DateTime _receivedDatetime = DateTime.MinValue;
        public DateTime ReceivedDatetime
        {
            get { return _receivedDatetime; }
            set
            {
                if (_receivedDatetime == value) return;
                _receivedDatetime = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("ReceivedDatetime"));
            }
        }

        private DateTime _sentDatetime = DateTime.MinValue;
        public DateTime SentDatetime
        {
            get { return _sentDatetime; }
            set
            {
                if (_sentDatetime == value) return;
                _sentDatetime = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("SentDatetime"));
            }
        }

        private bool _read = false;
        public bool Read
        {
            get { return _read; }
            set
            {
                if (_read == value) return;
                _read = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("Read"));
            }
        }

        private bool _sent = false;
        public bool Sent
        {
            get { return _sent; }
            set
            {
                if (_sent == value) return;
                _sent = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("Sent"));
            }
        }

        private string _bodyModified = string.Empty;
        public string BodyModified
        {
            get { return _bodyModified; }
            set
            {
                if (String.Compare(_bodyModified, value) == 0) return;
                _bodyModified = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("BodyModified"));
            }
        }

        /// <summary>
        /// This is a plain auto-property with no change notification, and Clone shares the same
        /// array with the copy.
        /// </summary>
        public byte[] ExtraData { get; set; }

        private bool _locked = false;
        public bool Locked
        {
            get { return _locked; }
            set
            {
                if (_locked == value) return;
                _locked = value;

                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("Locked"));
            }
        }

        private System.Drawing.Image _sourceAvatar = null;
        public System.Drawing.Image SourceAvatar
        {
            get
            {
                return _sourceAvatar;
            }
            // Private, so SetSource is the only way this value changes.
            private set
            {
                if (_sourceAvatar == value) return;
                _sourceAvatar = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("SourceAvatar"));
            }
        }

        private string _sourceName = string.Empty;
        public string SourceName
        {
            get { return _sourceName; }
            private set
            {
                if (String.Compare(_sourceName, value) == 0) return;
                _sourceName = value;
                // SourceName is the first half of ParentGuid, so the attachment is re-tagged
                // whenever it changes.
                SetAttachmentParent();
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("SourceName"));
            }
        }

        private System.Drawing.Image _targetAvatar = null;
        public System.Drawing.Image TargetAvatar
        {
            get
            {
                return _targetAvatar;
            }
            private set
            {
                if (_targetAvatar == value) return;
                _targetAvatar = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("TargetAvatar"));
            }
        }

        private string _targetName = string.Empty;
        public string TargetName
        {
            get { return _targetName; }
            private set
            {
                if (String.Compare(_targetName, value) == 0) return;
                _targetName = value;
                if (PropertyChanged != null)
                    PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs("TargetName"));
            }
        }

        public Message()
        {
            _guid = new NWGuid();
        }

        /// <summary>
        /// Passing null clears the stored source but leaves the earlier SourceAvatar and SourceName
        /// in place.
        /// </summary>
        public void SetSource(ISource source)
        {
            _source = source;

            if (source == null) return;

            SourceAvatar = source.Avatar;
            SourceName = source.Name;
        }

        public ISource GetSource()
        {
            return _source;
        }

        /// <summary>
        /// As with SetSource, a null target keeps the previous TargetAvatar and TargetName.
        /// </summary>
        public void SetTarget(ITarget target)
        {
            _target = target;

            if (target == null) return;

            TargetAvatar = target.Avatar;
            TargetName = target.Name;
        }

        public object Clone()
        {
            // The constructor gives the copy a fresh Guid instead of the original's.
            var copyMessage = new Message();

            copyMessage.Id = _id;
            copyMessage.Picture = _picture;
            // If the attachment's Clone does not return an IMultiMedia, the cast yields null and
            // the copy has no attachment.
            if (_mm != null) copyMessage.Attachment = _mm.Clone() as IMultiMedia;
            copyMessage.Body = Body;
            copyMessage.BodyModified = BodyModified;
            // Assigned by reference, so changes to the array's contents show in both messages; the
            // same holds for Picture.
            copyMessage.ExtraData = ExtraData;
            copyMessage.Locked = _locked;
            copyMessage.Read = _read;
            copyMessage.ReceivedDatetime = ReceivedDatetime;
            copyMessage.SentDatetime = SentDatetime;
            // Order matters for the attachment tag. For SourceName "Feed" and Sender "user1", the
            // cloned attachment is first tagged "_", then "_user1" here, and finally "Feed_user1"
            // after SetSource.
            copyMessage.Sender = Sender;
            copyMessage.Sent = _sent;
            // SourceName in the copy comes only from the source object. If the original's source
            // has since been cleared, the copy keeps an empty name while the original keeps its
            // old one.
            copyMessage.SetSource(_source);
            copyMessage.SetTarget(_target);

            return copyMessage;
        }

        private void SetAttachmentParent()
        {
            // With no attachment there is nothing to tag, so callers may invoke this at any time.
            if (_mm == null) return;

            // The tag is the plain concatenation of the two values: SourceName "Feed" and Sender
            // "user1" give "Feed_user1", and two empty values give "_".
            _mm.ParentGuid = _sourceName + "_" + _sender;
        }
    }
}

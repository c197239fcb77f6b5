using System;
using System.ComponentModel;
using System.Drawing;
using TelneRel;
namespace SocialHubLibrary
{
    /// <summary>
    /// Contract for one message passed from a source to targets; it is cloneable and raises
    /// PropertyChanged so bound lists refresh when a field changes.
    /// </summary>
    public interface IMessage : ICloneable, INotifyPropertyChanged
    {
        //1. Guid
        NWGuid Guid { get; }

        //2. Id
        string Id { get; set; }

        //2b. Sender
        string Sender { get; set; }

        //3. sender picture
        Image Picture  { get; set; }

        //3b. attachment
        IMultiMedia Attachment { get; set; }

        //4. body
        string Body { get; set; }

        //6. ReceiveDateTime
        DateTime ReceivedDatetime { get; set; }

        //7. SendDateTime
        DateTime SentDatetime  { get; set; }

        //8. message has been read or not
        bool Read { get; set; }

        //9. message has been sent out or not
        bool Sent { get; set; }

        //now for internal use:
        //10. modified body
        string BodyModified { get; set; }

        //10b extra data
        byte[] ExtraData { get; set; }

        //11. locked
        bool Locked { get; set; }

        //12. Source avatar
        Image SourceAvatar { get; }

        //13. Source name
        string SourceName { get; }

        //12. Target avatar
        Image TargetAvatar { get; }

        //13. Target name
        string TargetName { get; }

        /// <summary>
        /// Links the message to the source it came from; the SourceAvatar and SourceName members
        /// expose data from that source.
        /// </summary>
        void SetSource(ISource source);

        ISource GetSource();

        /// <summary>
        /// Links the message to the target it goes to; TargetAvatar and TargetName expose data from
        /// that target.
        /// </summary>
        void SetTarget(ITarget target);

    }
}

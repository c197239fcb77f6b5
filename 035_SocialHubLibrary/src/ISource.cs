using System.ComponentModel;
using TelneRel;

namespace SocialHubLibrary
{
    /// <summary>
    /// Corner of the picture where the avatar is placed when MergeAvatar is set.
    /// </summary>
    public enum Anchor
    {
        [Description("BottomLeft")] BottomLeft,
        [Description("TopLeft")] TopLeft,
        [Description("BottomRight")] BottomRight,
        [Description("TopRight")] TopRight
    }
    
    /// <summary>
    /// Each value is the divisor applied to the avatar size, so Scale3 on a 90 pixel avatar gives
    /// 30 pixels; NoScale is 0 so it must not be used as a divisor.
    /// </summary>
    public enum ImageScale
    {
        [Description("NoScale")] NoScale=0,
        [Description("Scale 1/2")] Scale2=2,
        [Description("Scale 1/3")] Scale3=3,
        [Description("Scale 1/4")] Scale4=4,
        [Description("Scale 1/5")] Scale5=5,
        [Description("Scale 1/6")] Scale6=6
    }

    /// <summary>
    /// A plugin that listens for incoming requests, builds messages from them and fills Incoming.
    /// </summary>
    public interface ISource : IPlugin
    {
        /// <summary>
        /// Begin and End enclose a batch and carry its message count; OnMessageArrived fires once
        /// for each message in between.
        /// </summary>
        event OnMessageSourceTotalEventHandler OnMessageArrivedBegin;
        event OnMessageSourceTotalEventHandler OnMessageArrivedEnd;
        event OnMessageSourceArrivedEventHandler OnMessageArrived;
        event OnSourceStartedEventHandler OnSourceStarted;
        event OnSourceStoppedEventHandler OnSourceStopped;

        //HTTP method
        //such as http://gmail.com/?action=sms&sender=%S&message=%A%B&date=%D&attachment=%a
        string TcpCommand { get; set; }

        //status
        bool IsRunning { get; }

        //central pool for unread messages only
        SortBindingSourceList<IMessage> Incoming { get; set; }

        //how many unread messages
        int UnreadCount { get; set; }

        //downloading status
        bool IsDownloading { get; set; }

        //merge avatar or not
        bool MergeAvatar { get; set; }

        //merge position with reference of application
        Anchor MergeAvatarPosition { get; set; }

        //scaling the avatar
        ImageScale MergeAvatarScale { get; set; }

        //if hide the image gotten from the source
        bool HideImage { get; set; }

        //hide sender
        bool HideSender { get; set; }

        //hide body
        bool HideBody { get; set; }

        //look for TcpCommand pattern match
        int Match(string url);

        //construct a new message from input parameters
        IMessage CreateRemoteMessage(string avatar, string sender, string message, string attachment, string extension, string datetime,string useragent);

        //stop start the source to listen to http reqs
        bool Start();
        /// <summary>
        /// Start and Stop return whether the change took effect; IsRunning reflects the result.
        /// </summary>
        bool Stop();

        //internal timer to loop over the attachment download
        void Timer(bool bForceTimer);

        //restart send, go through the database one by one
        void Reset();
    }
}

/*
 * Defines the attachment status values and the delegate signatures behind this library's events.
 * ISource uses them for arrival totals, single messages and start and stop notices, ITarget for
 * sent messages and IPlugin for status changes. The rest cover attachment downloads, crosses being
 * added or removed, and remotely received messages.
 */
using System.Collections.Generic;
using System.ComponentModel;
using TelneRel;

namespace SocialHubLibrary
{
    /// <summary>
    /// Values returned by IMultiMedia.GetStatus; each Description text matches its member name.
    /// </summary>
    public enum AttachmentAction
    {
        [Description("Download")] Download, 
        [Description("Cued")] Cued, 
        [Description("Cancel")] Cancel, 
        [Description("Preview")] Preview
    }

    /// <summary>
    /// Unlike the source-level handler below, the sender here is a Cross rather than an ISource.
    /// </summary>
    public delegate void OnMessageArrivedEventHandler(Cross sender, IMessage message);

    //report the total number of messages
    public delegate void OnMessageSourceTotalEventHandler(ISource sender, int iTotal);

    //report every single message
    public delegate void OnMessageSourceArrivedEventHandler(ISource sender, IMessage message);

    //report when send to target message gateway, delegate to target.ParseMessage
    public delegate void OnMessageTargetSentEventHandler(ITarget target, IMessage message);

    //report when match is found and an alert is send through the target
    public delegate void OnMessageAlertEventHandler(string sAlert, IMessage message);

    public delegate void OnAttachmentDownloadStartedEventHandler(IMultiMedia mm, string sTargetPath);
    public delegate void OnAttachmentDownloadProgressEventHandler(IMultiMedia mm, int iPercentage);
    /// <summary>
    /// The AsyncCompletedEventArgs carries any download error and whether the download was
    /// cancelled.
    /// </summary>
    public delegate void OnAttachmentDownloadCompletedEventHandler(IMultiMedia mm, AsyncCompletedEventArgs e);
    public delegate void OnAttachmentDownloadEnqueuedEventHandler(IMultiMedia mm);

    public delegate void OnCrossAddedEventHandler(Cross c);
    
    public delegate void OnCrossRemovedEventHandler(Cross c);

    public delegate void OnSourceStartedEventHandler(ISource source);

    public delegate void OnSourceStoppedEventHandler(ISource source);

    public delegate void OnPluignStatusChangedHandler(IPlugin plugin, Status s);

    public delegate void OnRemoteMessageReceivedEventHandler(int pid, List<Cross> crosses, IMessage mess);

}

using System;
using System.Net;

namespace SocialHubLibrary
{
    /// <summary>
    /// Contract for a downloadable attachment; IComparable lets attachments be ordered, for example
    /// in a download queue.
    /// </summary>
    public interface IMultiMedia : ICloneable, IComparable
    {
        //1. Guid
        string Guid { get; set; }

        // 2. source address
        string Source { get; set; }

        //2b. file extension
        string Extension { get; set; }

        //3. local storage
        string TargetDownload { get; set; }

        //4. status
        AttachmentAction GetStatus();

        //5. percentage downloaded
        int PercentageDownload { get; set; }

        //6. size (bytes)
        long Size { get; set; }

        /// <summary>
        /// Guid of the message that owns this attachment, kept as a string to match Guid here.
        /// </summary>
        string ParentGuid { get; set; }

        /// <summary>
        /// Starts the transfer with the WebClient passed in, so the caller decides which client is
        /// used.
        /// </summary>
        bool Download(WebClient client);
    }
}

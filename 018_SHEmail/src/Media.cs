using System.IO;
using System.Net;

namespace SHEmail
{
    public class Audio : SocialHubLibrary.Audio
    {
        /// <summary>
        /// Mandatory. The byte data representing the raw audio
        /// </summary>
        public byte[] Data { get; set; }

        /// <summary>
        /// Writes the media data to its download target and marks
        /// the download as complete.
        /// </summary>
        /// <param name="client">The web client used</param>
        /// <returns>True if the media item was successfully downloaded</returns>
        public override bool Download(WebClient client)
        {
            // Guards run before any file is touched; a false return leaves no file and no progress
            // change.
            if (string.IsNullOrEmpty(TargetDownload)) return false;
            if (string.IsNullOrEmpty(Source)) return false;
            // An empty array passes this check and produces a zero-length file that still counts
            // as downloaded.
            if (Data == null) return false;

            // FileMode.Create truncates an existing target, so a shorter attachment never leaves
            // stale bytes from an earlier file behind.
            using (FileStream fout = new FileStream(TargetDownload, FileMode.Create))
            {
                // The whole attachment is already in memory, so one write covers it and the client
                // is never used.
                fout.Write(Data, 0, Data.Length);
            }

            // Set only after the stream is closed, so a write or open failure throws before the
            // item is marked complete.
            PercentageDownload = 100;
            return true;
        }
    }

    public class Video : SocialHubLibrary.Video
    {
        /// <summary>
        /// Mandatory. The byte data representing the raw video
        /// </summary>
        public byte[] Data { get; set; }

        /// <summary>
        /// Writes the media data to its download target and marks
        /// the download as complete.
        /// </summary>
        /// <param name="client">The web client used</param>
        /// <returns>True if the media item was successfully downloaded</returns>
        public override bool Download(WebClient client)
        {
            if (string.IsNullOrEmpty(TargetDownload)) return false;
            if (string.IsNullOrEmpty(Source)) return false;
            if (Data == null) return false;

            // FileMode.Create replaces any existing file at the target rather than appending to
            // it.
            using (FileStream fout = new FileStream(TargetDownload, FileMode.Create))
            {
                fout.Write(Data, 0, Data.Length);
            }

            PercentageDownload = 100;
            return true;
        }
    }

    public class Photo : SocialHubLibrary.Photo
    {
        /// <summary>
        /// Mandatory. The byte data representing the raw photo
        /// </summary>
        public byte[] Data { get; set; }

        /// <summary>
        /// Writes the media data to its download target and marks
        /// the download as complete.
        /// </summary>
        /// <param name="client">The web client used</param>
        /// <returns>True if the media item was successfully downloaded</returns>
        public override bool Download(WebClient client)
        {
            if (string.IsNullOrEmpty(TargetDownload)) return false;
            if (string.IsNullOrEmpty(Source)) return false;
            if (Data == null) return false;

            // FileMode.Create replaces any existing file at the target rather than appending to
            // it.
            using (FileStream fout = new FileStream(TargetDownload, FileMode.Create))
            {
                fout.Write(Data, 0, Data.Length);
            }

            PercentageDownload = 100;
            return true;
        }
    }
}

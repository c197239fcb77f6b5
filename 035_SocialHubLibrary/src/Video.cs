/*
 * A video kind of MultiMedia. The constructor starts PercentageDownload at -1, and Clone builds a
 * new Video that carries over Guid, ParentGuid, Source, Extension, TargetDownload and
 * PercentageDownload.
 */
using System;

namespace SocialHubLibrary
{
    public class Video : MultiMedia
    {

        #region Constructors
        public Video()
            : base()
        {
            // Disable percentage
            PercentageDownload = -1;
        }
        #endregion Constructors
        

        /// <summary>
        /// Returns an object Video 
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            Video video = new Video();
            video.Guid = Guid;
            video.ParentGuid = ParentGuid;
            video.Source = Source;
            video.Extension = Extension;
            video.TargetDownload = TargetDownload;
            // Copying this last replaces the -1 set by the Video constructor, so the clone keeps
            // the original's download progress.
            video.PercentageDownload = PercentageDownload;
            return video;
        }

    }// ------------------------------------------------
}

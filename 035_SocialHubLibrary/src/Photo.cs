/*
 * A photo kind of MultiMedia. The constructor starts PercentageDownload at -1, and Clone builds a
 * new Photo that carries over Guid, ParentGuid, Source, Extension, TargetDownload and
 * PercentageDownload.
 */
using System;

namespace SocialHubLibrary
{
    public class Photo : MultiMedia
    {

        #region Constructors
        public Photo()
            : base()
        {
            // Disable percentage
            PercentageDownload = -1;
        }
        #endregion Constructors

        /// <summary>
        /// Returns an object Photo 
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            Photo photo = new Photo();
            photo.Guid = Guid;
            photo.ParentGuid = ParentGuid;
            photo.Source = Source;
            photo.Extension = Extension;
            photo.TargetDownload = TargetDownload;
            // Copying this after construction overwrites the constructor's -1, so a cloned photo
            // shows the same download progress as its source.
            photo.PercentageDownload = PercentageDownload;
            return photo;
        }

    }// ------------------------------------------------
}

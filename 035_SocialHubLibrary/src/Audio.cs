/*
 * An audio kind of MultiMedia. The constructor starts PercentageDownload at -1, and Clone builds a
 * new Audio that carries over Guid, ParentGuid, Source, Extension, TargetDownload and
 * PercentageDownload.
 */
using System;

namespace SocialHubLibrary
{
    public class Audio : MultiMedia
    {

        #region Constructors
        public Audio()
            : base()
        {
            // Disable percentage
            PercentageDownload = -1;
        }
        #endregion Constructors

        /// <summary>
        /// Returns an object Audio 
        /// </summary>
        /// <returns></returns>
        public override object Clone()
        {
            Audio audio = new Audio();
            audio.Guid = Guid;
            audio.ParentGuid = ParentGuid;
            audio.Source = Source;
            audio.Extension = Extension;
            audio.TargetDownload = TargetDownload;
            // Copying this after construction replaces the constructor's -1, so a clone reports
            // the same progress as its original.
            audio.PercentageDownload = PercentageDownload;
            return audio;
        }

    }// ------------------------------------------------
}

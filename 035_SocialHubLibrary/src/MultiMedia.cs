using System;
using System.ComponentModel;
using System.Net;


namespace SocialHubLibrary
{
    [Serializable]
    [Bindable(true)]
    public abstract class MultiMedia : IMultiMedia
    {
        #region IMultiMedia Members

        public string Guid { get; set; }
        public string Source { get; set; }
        public string Extension { get; set; }
        public string TargetDownload { get; set; }
        public string ParentGuid { get; set; }
        [DefaultValue(-1)]
        public int PercentageDownload { get; set; }
        public long Size { get; set; }

        #endregion

        #region Default Init

        protected MultiMedia() { PercentageDownload = -1; }

        #endregion

        #region Instance Methods

        public int CompareTo(object obj)
        {
            int iret = -1;

            if (obj == null)
                return iret;


            IMultiMedia im = obj as IMultiMedia;
            if (im == null)
                return iret;

            iret = string.Compare(this.GetType().Name, im.GetType().Name);

            im = null;
            return iret;
        }

        #region Initable Methods

        public abstract object Clone();

        #endregion

        #region Public Improtant Methods

        public AttachmentAction GetStatus()
        {
            if (PercentageDownload < 0)
                return AttachmentAction.Download;



			if (PercentageDownload >= 100  && !string.IsNullOrEmpty(TargetDownload))
				return AttachmentAction.Preview;
			else if (PercentageDownload == 0)
                return AttachmentAction.Cued;
            else 
                return AttachmentAction.Cancel;
        }

        public virtual bool Download(WebClient client)
        {
            if (client == null)
                return false;

            if (string.IsNullOrEmpty(Source))
                return false;

            if (string.IsNullOrEmpty(TargetDownload))
                return false;

            client.DownloadFileAsync(new Uri(Source), TargetDownload);
            return true;
        }
        #endregion

        #endregion
    }
}

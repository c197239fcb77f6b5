/*
 * Holds one email attachment's file name, extension, raw bytes and an identifier taken from a new
 * TelneRel.NWGuid, filled in by Set; subclasses add only their MediaAttribute extension tags.
 */
using System;
using System.IO;

namespace EmailWrapper
{
    public abstract class Media
    {
        #region "properties"
        public string Guid
        {
            get;
            set;
        }
        public string Source
        {
            get;
            set;
        }
        public string Extension
        {
            get;
            set;
        }
        public byte[] Data
        {
            get;
            set;
        }
        #endregion

        #region "constructor"
        public Media()
        {
            Guid = String.Empty;
            Source = String.Empty;
        }
        #endregion

        #region "internal methods"
        internal virtual void Set(Axel.Email.Attachment obj)
        {
            // A null attachment keeps the constructor's defaults: empty Guid and Source, null
            // Extension and Data.
            if (obj == null) return;

            Source = obj.Filename;
            Guid = new TelneRel.NWGuid().Value;
            // Extension stays null for a null or empty filename; Path.GetExtension keeps the dot
            // and case, so "a.JPG" gives ".JPG".
            if (!String.IsNullOrEmpty(obj.Filename))
                Extension = Path.GetExtension(obj.Filename);
            Data = obj.GetData();
        }
        #endregion
    }
}

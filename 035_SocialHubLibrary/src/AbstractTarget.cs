using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Net.NetworkInformation;

using TelneRel;
using TelneRel.Functions;


namespace SocialHubLibrary
{
    [Serializable]
    [Bindable(true)]
    public abstract class AbstractTarget : ITarget
    {
        #region ITarget Members

        [Bindable(true)]
        public abstract string Name { get; set; }
        /// <summary>Define the default color to create on the the first time in settings.xml</summary>
        [System.Xml.Serialization.XmlIgnore]
        public abstract Color Color { get; set; }
        [System.Xml.Serialization.XmlIgnore]
        public abstract Image Avatar { get; set; }

        public abstract string ToDisplay();

        public abstract string GetKey();

        #endregion

        #region Global Properties

        private NWGuid _guid;
        public NWGuid Guid { get { return _guid; } set { _guid = value; } }

        private SortBindingSourceList<IMessage> _sent;
        public SortBindingSourceList<IMessage> Sent { get { return _sent; } set { _sent = value; } }

        #endregion

        #region Events and Handles

        public event PropertyChangedEventHandler PropertyChanged;
        public event OnMessageTargetSentEventHandler OnMessageTargetSent;
        public event OnPluignStatusChangedHandler OnPluignStatusChanged;

        #endregion

        #region Init Methods

        public AbstractTarget()
        {
            _guid = new NWGuid();
            _sent = new SortBindingSourceList<IMessage>();
        }

        ~AbstractTarget()
        {
            if (_sent != null)
                _sent.Clear();

            _sent = null;
        }

        #endregion

        #region Instance Methods

        /// <summary>Add message to Sent message List. It will verify if the message already exist.</summary>
        /// <returns>It returns true if Added, and false not.(can be null or exist)</returns>
        public virtual bool AddMessage(IMessage message)
        {
            bool bReturn = false;

            if (message == null)
                return bReturn;

            if (_sent == null)
                return bReturn;

            if (_sent.Contains(message))
                return bReturn;

            _sent.Add(message);
            bReturn = true;

            return bReturn;
        }

        public virtual bool ParseMessage(ISource sender, IMessage message, out IMessage sentMessage)
        {
            sentMessage = null;

            if (message == null)
                return false;

            if (message.Sent)
            {
                message.SetTarget(this);
                message.SentDatetime = DateTime.UtcNow;
                if (_sent != null)
                {
                    sentMessage = message.Clone() as IMessage;
                    sentMessage.PropertyChanged += new PropertyChangedEventHandler(Message_PropertyChanged);
                    
                    sentMessage.SetSource(sender);
                    sentMessage.SetTarget(this);

                    sentMessage.Read = true;

                    if (OnMessageTargetSent != null)
                        OnMessageTargetSent(this, sentMessage);
                }
            }

            return message.Sent;
        }

        public virtual bool RemoveMessage(IMessage message)
        {
            bool bReturn = false;
            
            if (message == null)
                return bReturn;
           
            if ( _sent == null || !_sent.Any())
                return bReturn;


            foreach (IMessage m in _sent)
            {
                if (m == null)
                    continue;

                if (!m.Guid.Equals(message.Guid))
                    continue;

                m.PropertyChanged -= new PropertyChangedEventHandler(Message_PropertyChanged);
                _sent.Remove(m);
                bReturn = true;
                break;
            }

            return bReturn;
        }

        public virtual bool WithdrawsMessage()
        {
            bool bReturn = false;
            if (_sent == null)
                return bReturn;

            bReturn = true;

            return bReturn;
        }

        public virtual bool WithdrawsMessage(string sourceCommand) 
        {
            bool bReturn = false;
            if (_sent == null)
                return bReturn;

            bReturn = true;

            return bReturn;
        }

        public virtual bool WithdrawsMessage(IMessage message)
        {
            bool bReturn = false;
            
            if (_sent == null)
                return bReturn;

            if (message == null)
                return bReturn;

            bReturn = true;
            
            return bReturn;
        }

        /// <summary>
        ///  Get Key for this instance 
        /// </summary>
        public override string ToString()
        {
            return GetKey();
        }

        #endregion

        #region Protected Methods

        protected void LaunchPluginStatusChanged(Status s)
        {
            if (OnPluignStatusChanged != null)
                OnPluignStatusChanged(this, s);
        }

        protected string GetAttachmentImageBase64(IMessage message)
        {
            string sret = string.Empty;
            if (message == null)
                return sret;

            if (message.Picture == null)
                return sret;

            byte[] buffer = null;
            try
            {
                Bitmap bm = message.Picture as Bitmap;
                if (bm != null && bm.RawFormat != null && !bm.RawFormat.Guid.Equals(null))
                {
                    using (MemoryStream ms = new MemoryStream())
                    {
                        bm.Save(ms, new System.Drawing.Imaging.ImageFormat(bm.RawFormat.Guid));
                        buffer = ms.ToArray();
                    }
                }
                bm = null;
            }
            catch (Exception exm)
            {
                Debug.WriteLine(exm.Message);
            }

            if (buffer == null)
                return sret;

            sret = Convert.ToBase64String(buffer);
            buffer = null;
            return sret;
        }

        protected string GetAttachmentImageBase64(ISource sender, IMessage message)
        {
            string sret = string.Empty;
            if (message == null)
                return sret;

            if (message.Picture == null)
                return sret;

            if (sender == null)
                return sret;

            if (!sender.MergeAvatar)
            {
                sret = GetAttachmentImageBase64(message);
            }
            else
            {
                if (sender.Avatar == null)
                {
                    sret = GetAttachmentImageBase64(message);
                }
                else 
                {
                    byte[] buffer = GetMergeAvatarImage(sender, message);
                    if (buffer == null)
                        return sret;

                    sret = Convert.ToBase64String(buffer);
                    buffer = null;
                }
            }

            return sret;
        }

        protected bool SaveAttachmentImage(IMessage message, string fileTarget)
        {
            bool bret = false;
            if (message == null)
                return bret;

            if (message.Picture == null)
                return bret;

            if (string.IsNullOrEmpty(fileTarget))
                return bret;

            byte[] buffer = null;
            try
            {
                Bitmap bm = message.Picture as Bitmap;
                if (bm != null && bm.RawFormat != null && !bm.RawFormat.Guid.Equals(null))
                {
                    using (MemoryStream ms = new MemoryStream())
                    {
                        bm.Save(ms, new System.Drawing.Imaging.ImageFormat(bm.RawFormat.Guid));
                        buffer = ms.ToArray();
                    }
                }
                bm = null;



                using (FileStream fs = new FileStream(fileTarget, FileMode.Create, FileAccess.Write, FileShare.ReadWrite))
                {
                    lock (fs)
                    {
                        try
                        {
                            if (buffer != null)
                                fs.Write(buffer, 0, buffer.Length);

                            fs.Close();
                            bret = true;
                        }
                        catch (Exception ex)
                        {
                            Debug.WriteLine(ex.Message);
                        }
                    }
                }

                buffer = null;
            }
            catch (Exception exm)
            {
                Debug.WriteLine(exm.Message);
            }

            return bret;
        }

        protected bool SaveAttachmentImage(ISource sender, IMessage message, string fileTarget)
        {
            bool bret = false;
            if (message == null)
                return bret;

            if (message.Picture == null)
                return bret;

            if (sender == null)
                return bret;

            if (string.IsNullOrEmpty(fileTarget))
                return bret;

            if (!sender.MergeAvatar)
            {
                bret = SaveAttachmentImage(message, fileTarget);
            }
            else
            {
                if (sender.Avatar == null)
                {
                    bret = SaveAttachmentImage(message, fileTarget);
                }
                else
                {
                    try
                    {
                        byte[] buffer = GetMergeAvatarImage(sender, message);
                        if (buffer == null)
                            return bret;

                        using (FileStream fs = new FileStream(fileTarget, FileMode.Create, FileAccess.Write, FileShare.ReadWrite))
                        {
                            lock (fs)
                            {
                                try
                                {
                                    if (buffer != null)
                                        fs.Write(buffer, 0, buffer.Length);

                                    fs.Close();
                                    bret = true;
                                }
                                catch (Exception ex)
                                {
                                    Debug.WriteLine(ex.Message);
                                }
                            }
                        }

                        buffer = null;
                    }
                    catch (Exception exm)
                    {
                        Debug.WriteLine(exm.Message);
                    }
                }
            }

            return bret;
        }
        #endregion

        #region Privates

        private void Message_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (PropertyChanged != null)
                PropertyChanged(sender, e);
        }

        private byte[] GetMergeAvatarImage(ISource sender, IMessage message) 
        {
            byte[] buffer = null;
            if (sender == null)
                return buffer;

            if (message == null)
                return buffer;

            if (message.Picture == null)
                return buffer;

            try
            {
                Bitmap bm = message.Picture as Bitmap;
                Image bmt = bm.Clone() as Image;

                Image imgSenderAvatar = GetScaledImage(sender.Avatar, bmt.Size, sender.MergeAvatarScale);
                using (Graphics g = Graphics.FromImage(bmt))
                {
                    if(sender.MergeAvatarPosition == Anchor.BottomLeft)
                        g.DrawImage(imgSenderAvatar, new Rectangle(0, bm.Height - imgSenderAvatar.Height - 1, imgSenderAvatar.Width, imgSenderAvatar.Height), 0, 0, imgSenderAvatar.Width, imgSenderAvatar.Height, GraphicsUnit.Pixel);
                    else if (sender.MergeAvatarPosition == Anchor.BottomRight)
                        g.DrawImage(imgSenderAvatar, new Rectangle(bm.Width - imgSenderAvatar.Width - 1, bm.Height - imgSenderAvatar.Height - 1, imgSenderAvatar.Width, imgSenderAvatar.Height), 0, 0, imgSenderAvatar.Width, imgSenderAvatar.Height, GraphicsUnit.Pixel);
                    else if (sender.MergeAvatarPosition == Anchor.TopLeft)
                        g.DrawImage(imgSenderAvatar, new Rectangle(0, 0, imgSenderAvatar.Width, imgSenderAvatar.Height), 0, 0, imgSenderAvatar.Width, imgSenderAvatar.Height, GraphicsUnit.Pixel);
                    else if (sender.MergeAvatarPosition == Anchor.TopRight)
                        g.DrawImage(imgSenderAvatar, new Rectangle(bm.Width - imgSenderAvatar.Width - 1, 0, imgSenderAvatar.Width, imgSenderAvatar.Height), 0, 0, imgSenderAvatar.Width, imgSenderAvatar.Height, GraphicsUnit.Pixel);

                    if (bmt != null && bmt.RawFormat != null && !bmt.RawFormat.Guid.Equals(null))
                    {
                        using (MemoryStream ms = new MemoryStream())
                        {
                            bmt.Save(ms, new System.Drawing.Imaging.ImageFormat(bmt.RawFormat.Guid));
                            buffer = ms.ToArray();
                        }
                    }
                }

                if (imgSenderAvatar != null)
                    imgSenderAvatar.Dispose();
                imgSenderAvatar = null;

                if (bmt != null)
                    bmt.Dispose();
                bmt = null;
                bm = null;
            }
            catch (Exception ex)
            {
                Debug.WriteLine(ex.Message);
            }

            return buffer;
        }

        private Image GetScaledImage(Image img, Size sz, ImageScale scale)
        {
            Image imgReturn = null;
            if (img == null)
                return imgReturn;

            if (sz.IsEmpty)
                sz = new Size(img.Width, img.Height);

            int iWidth = 0;
            int iHeight = 0;

            if (scale == ImageScale.NoScale)
            {
                iWidth = sz.Width;
                iHeight = sz.Height;
            }
            else if (scale == ImageScale.Scale2)
            {
                iWidth = sz.Width / 2;
                iHeight = sz.Height / 2;
            }
            else if (scale == ImageScale.Scale3)
            {
                iWidth = sz.Width / 3;
                iHeight = sz.Height / 3;
            }
            else if (scale == ImageScale.Scale4)
            {
                iWidth = sz.Width / 4;
                iHeight = sz.Height / 4;
            }
            else if (scale == ImageScale.Scale5)
            {
                iWidth = sz.Width / 5;
                iHeight = sz.Height / 5;
            }
            else if (scale == ImageScale.Scale6)
            {
                iWidth = sz.Width / 6;
                iHeight = sz.Height / 6;
            }

            Rectangle rect = new Rectangle(0, 0, iWidth, iHeight);
            Bitmap bm = new Bitmap(iWidth, iHeight);
            bm.SetResolution(img.HorizontalResolution, img.VerticalResolution);

            using (Graphics g = Graphics.FromImage(bm))
            {
                g.CompositingMode = System.Drawing.Drawing2D.CompositingMode.SourceCopy;
                g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality;
                g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;

                using (System.Drawing.Imaging.ImageAttributes wrapMode = new System.Drawing.Imaging.ImageAttributes())
                {
                    wrapMode.SetWrapMode(System.Drawing.Drawing2D.WrapMode.TileFlipXY);
                    g.DrawImage(img,
                                rect,
                                0, 0, img.Width, img.Height,
                                GraphicsUnit.Pixel,
                                wrapMode);
                }
            }

            imgReturn = bm;

            bm = null;

            return imgReturn;
        }

        #endregion
    }
}

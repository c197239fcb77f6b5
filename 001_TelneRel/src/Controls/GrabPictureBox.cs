/*
 * Picture box that takes an image from a file dialog or a screen capture and removes it again,
 * through two 26-pixel hot spots. The top-right square adds or removes, and the bottom-left square
 * captures. OnResize places the squares, OnMouseMove records which one the pointer is over, and
 * OnMouseClick acts on a left click using those flags. Every change of image ends in SetImage,
 * which sets base.Image, the IsToRemove flag that picks the glyph, and the cached Base64 text.
 * Adding and removing raise cancelable events first and plain events after; failed file checks
 * raise FileNotExists or FileTooLarge instead.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

using ComponentFactory.Krypton.Toolkit;

using TelneRel.ScreenCapture;
using TelneRel.Functions.SystemInfo;

namespace TelneRel.Controls
{
    public class GrabPictureBox : PictureBox
    {
        #region GrabSize

        /// <summary>
        /// Default size limit in bytes: 400 * 1024 = 409,600.
        /// </summary>
        public const long GrabSize = 400 * 1024;

        #endregion

        #region Membri private

        /// <summary>
        /// Hot-spot rectangles in client coordinates, rebuilt by OnResize and empty until the first
        /// resize.
        /// </summary>
        Rectangle rectRemoveArea;
        Rectangle rectSnapshotArea;

        /// <summary>
        /// Hover flags set by OnMouseMove and read by OnMouseClick, so a click acts on where the
        /// pointer last moved.
        /// </summary>
        bool IsIntoRemoveArea;
        bool IsIntoSnapshotArea;

        #endregion

        #region Eventi pubblici

        public event EventHandler OnImageRemoved;
        public event CancelEventHandler OnImageRemoving;
        public event EventHandler OnImageAdded;
        public event CancelEventHandler OnImageAdding;
        public event EventHandler FileNotExists;
        /// <summary>
        /// Raised with the rejected file when its length exceeds GrabSizeLimit.
        /// </summary>
        public event EventFileHandler FileTooLarge;

        #endregion

        #region Delagates

        public delegate void EventFileHandler(object sender, System.IO.FileInfo fi);

        #endregion

        #region Proprieta' 

        /// <summary>
        /// Hides PictureBox.Image so every assignment goes through SetImage. A non-null value is
        /// cloned, so the caller keeps its own instance and may dispose it, as AddImage does right
        /// after assigning.
        /// </summary>
        public new System.Drawing.Image Image
        {
            get
            {
                return base.Image;
            }
            set
            {
                if (value == null)
                {
                    SetImage(null);
                }
                else
                {
                    SetImage(value.Clone() as System.Drawing.Image);
                }

                Invalidate();
            }
        }

        public override bool AllowDrop
        {
            get
            {
                return base.AllowDrop;
            }
            set
            {
                base.AllowDrop = value;
            }
        }

        /// <summary>
        /// Largest accepted file length in bytes. A file of exactly this length still loads,
        /// because AddImage rejects only greater lengths.
        /// </summary>
        [System.ComponentModel.DefaultValue(GrabSize)]
        public long GrabSizeLimit { get; set; }

        [System.ComponentModel.DefaultValue("Image Files(*.jpg; *.jpeg; *.gif; *.bmp; *.png; *.tiff;)|*.jpg; *.jpeg; *.gif; *.bmp; *.png; *.tiff;")]
        public string ImageFileFilter { get; set; }
        /// <summary>
        /// Extension, with its leading dot, of the last file loaded. It is cleared on removal and
        /// not set by SetImageBase64.
        /// </summary>
        public string ImageExtension { get; set; }

        #endregion

        #region Variabili private

        /// <summary>
        /// Glyph stroke width. penWidth / 3 gives the 1-pixel inset and dotted-border width used in
        /// OnResize and OnPaint.
        /// </summary>
        int penWidth = 3;
        /// <summary>
        /// True while an image is shown. It mirrors base.Image through SetImage and decides whether
        /// the top-right square adds or removes.
        /// </summary>
        bool IsToRemove = false;
        /// <summary>
        /// Base64 of the current image in its raw format, kept in step by SetImage.
        /// </summary>
        string imageBase64 = string.Empty;

        #endregion

        #region Metodi pubblici

        public GrabPictureBox()
        {
            DoubleBuffered = true;

            ImageFileFilter = "Image Files(*.jpg; *.jpeg; *.gif; *.bmp; *.png; *.tiff;)|*.jpg; *.jpeg; *.gif; *.bmp; *.png; *.tiff;";
            GrabSizeLimit = GrabSize;
        }

        #endregion

        #region Metodi protetti

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            // The remove square hugs the top-right corner and the snapshot square the bottom-left,
            // both shrunk to fit a smaller control. With Width 100 and Height 80 they become (73,
            // 1, 26, 26) and (0, 53, 26, 26).
            int s = Width - 26;
            if (s < 0) s = 0;

            int w = 26;
            if (w > Width) w = Width;
            int h = 26;
            if (h > Height) h = Height;

            rectRemoveArea = new Rectangle(s - penWidth / 3, penWidth / 3, w, h);
            rectSnapshotArea = new Rectangle(0, Height - h - penWidth / 3, w, h);
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

            // Anti-aliasing is switched on only when a Krypton palette exists and does not use
            // system colours.
            if (KryptonManager.CurrentGlobalPalette != null)
                if (!KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
                {
                    pe.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                    pe.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                }

            // An empty, transparent or black back colour gives white glyphs; any other gives a
            // darker shade of the back colour, so the glyphs contrast with the background.
            Color cBorder = base.BackColor;
            if (cBorder.IsEmpty || cBorder == Color.Transparent || cBorder == Color.Black)
                cBorder = Color.White;
            else
                cBorder = ControlPaint.Dark(cBorder);

            using (Pen pBorder = new Pen(cBorder, (int)(penWidth / 3.0)))
            {
                pBorder.DashStyle = DashStyle.Dot;
                pe.Graphics.DrawRectangle(pBorder, rectRemoveArea);
            }

            // With an image, the top-right square shows two diagonals. Without one it shows a
            // plus, and the bottom-left snapshot icon is drawn as well.
            if (IsToRemove)
            {
                using (Pen pActionBoarder = new Pen(cBorder, penWidth))
                {
                    pActionBoarder.DashCap = DashCap.Round;
                    pe.Graphics.DrawLine(pActionBoarder, new Point(rectRemoveArea.X + 4, rectRemoveArea.Y + 4), new Point(rectRemoveArea.X + rectRemoveArea.Width - 4, rectRemoveArea.Y + rectRemoveArea.Height - 4));
                    pe.Graphics.DrawLine(pActionBoarder, new Point(rectRemoveArea.X + rectRemoveArea.Width - 4, rectRemoveArea.Y + 4), new Point(rectRemoveArea.X + 4, rectRemoveArea.Y + rectRemoveArea.Height - 4));
                }
            }
            else
            {
                using (Pen pActionBoarder = new Pen(cBorder, penWidth))
                {
                    pActionBoarder.DashCap = DashCap.Round;
                    pe.Graphics.DrawLine(pActionBoarder, new Point(rectRemoveArea.X + rectRemoveArea.Width / 2, rectRemoveArea.Y + 3), new Point(rectRemoveArea.X + rectRemoveArea.Width / 2, rectRemoveArea.Y + rectRemoveArea.Height - 3));
                    pe.Graphics.DrawLine(pActionBoarder, new Point(rectRemoveArea.X + 3, rectRemoveArea.Height / 2), new Point(rectRemoveArea.X + rectRemoveArea.Width - 3, rectRemoveArea.Height / 2));
                }

                using (Pen pSnapshotBoarder = new Pen(cBorder, (int)(penWidth / 3.0)))
                {
                    pSnapshotBoarder.DashStyle = DashStyle.Dot;
                    pe.Graphics.DrawRectangle(pSnapshotBoarder, rectSnapshotArea);
                }

                using (SolidBrush br = new SolidBrush(cBorder))
                {
                    pe.Graphics.FillEllipse(br, new Rectangle(rectSnapshotArea.X + penWidth * 2, rectSnapshotArea.Y + penWidth * 2, rectSnapshotArea.Width - penWidth * 4, rectSnapshotArea.Height - penWidth * 4));
                    pe.Graphics.FillRectangle(br, new Rectangle(rectSnapshotArea.X + penWidth, rectSnapshotArea.Y + penWidth * 3, rectSnapshotArea.Width - penWidth * 2, rectSnapshotArea.Height - penWidth * 4));
                }

                using (Pen pSnapshotMask = new Pen(Color.Black, 2.0f))
                {
                    pe.Graphics.DrawEllipse(pSnapshotMask, new Rectangle(rectSnapshotArea.X + 8, rectSnapshotArea.Y + 10, rectSnapshotArea.Width - 16, rectSnapshotArea.Height - 16));
                }
            }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);

            Cursor = DefaultCursor;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            // Both flags are cleared first, so moving off a square clears it. On a small control
            // the squares can overlap, and then both flags are true.
            IsIntoRemoveArea = false;
            IsIntoSnapshotArea = false;

            if (!rectRemoveArea.IsEmpty) IsIntoRemoveArea = rectRemoveArea.Contains(e.Location);
            if (!rectSnapshotArea.IsEmpty) IsIntoSnapshotArea = rectSnapshotArea.Contains(e.Location);

            if (!IsIntoRemoveArea & !IsIntoSnapshotArea)
                Cursor = DefaultCursor;
            else
                Cursor = Cursors.Hand;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);

            if (e.Button != MouseButtons.Left) return;

            // If both flags are set, the add or remove action runs before the capture.
            if (IsIntoRemoveArea) Action();
            if (IsIntoSnapshotArea) Snapshot();
        }

        #endregion

        #region Metodi pubblici

        /// <summary>
        /// Returns the cached text without re-encoding the image.
        /// </summary>
        public string GetImageBase64()
        {
            return imageBase64;
        }

        /// <summary>
        /// The text is stored first, but every path that reaches SetImage replaces it. Empty input
        /// or a decode failure leaves an empty string, and a decoded image is re-encoded, so the
        /// cache holds the re-encoded form rather than the input.
        /// </summary>
        public void SetImageBase64(string value)
        {
            imageBase64 = value;

            if (string.IsNullOrEmpty(value))
            {
                SetImage(null);
            }
            else
            {
                try
                {
                    System.Drawing.Image img = null;
                    byte[] image = System.Convert.FromBase64String(value);
                    using (System.IO.MemoryStream ms = new System.IO.MemoryStream(image, 0, image.Length))
                    {
                        ms.Write(image, 0, image.Length);
                        // validateImageData is true, so data that is not an image throws, and the
                        // catch below clears the box.
                        img = System.Drawing.Image.FromStream(ms, true);
                        ms.Close();
                    }
                    image = null;

                    if (img != null)
                    {
                        // The clone is what is kept, so the shown image does not depend on the
                        // stream disposed above. The decoded original is then disposed.
                        SetImage(img.Clone() as System.Drawing.Image);

                        img.Dispose();
                        img = null;
                    }
                }
                catch { SetImage(null); }
            }
        }

        #endregion

        #region Metodi privati

        private void Action()
        {
            if (IsToRemove)
                RemoveImage();
            else
                AddImage();
        }

        /// <summary>
        /// Captures, saves to a temporary PNG file and loads it through AddImage(FileInfo), so the
        /// size limit and OnImageAdded apply. OnImageAdding is not raised on this path, and any
        /// exception ends the capture silently.
        /// </summary>
        private void Snapshot()
        {
            try
            {
                System.IO.FileInfo fi = null;
                // The capture bitmap is disposed once saved; only the file on disk is used
                // afterwards.
                using (Bitmap bmpScreenCapture = ScreenCapture.ScreenCapture.CaptureArea(string.Empty))
                {
                    fi = GetTempImageFilemane(bmpScreenCapture);
                }
                if (fi != null)
                    AddImage(fi);

                LibSystem.ShortWaitMsec(1000);
                fi = null;
            }
            catch { }
        }

        /// <summary>
        /// Returns the saved file, or null when bmp is null or building the path or saving fails.
        /// Snapshot treats null as nothing to add.
        /// </summary>
        private System.IO.FileInfo GetTempImageFilemane(Bitmap bmp)
        {
            System.IO.FileInfo fi = null;

            if (bmp == null) return fi;

            try
            {
                fi = new System.IO.FileInfo(TempManagerSingleton.Instance.GetTempFileName(new NWGuid().Value + ".png"));
                bmp.Save(fi.FullName);
            }
            catch
            {
                fi = null;
            }

            return fi;
        }

        /// <summary>
        /// Encodes in the image's own raw format. On failure the previous cached text is left
        /// unchanged.
        /// </summary>
        private void CalculateImageBase64()
        {
            if (Image == null) return;

            try
            {
                using (System.IO.MemoryStream m = new System.IO.MemoryStream())
                {
                    Image.Save(m, Image.RawFormat);
                    imageBase64 = Convert.ToBase64String(m.ToArray());
                    m.Close();
                }
            }
            catch { }
        }

        /// <summary>
        /// Checks run in order: a missing file raises FileNotExists, one longer than GrabSizeLimit
        /// raises FileTooLarge, and only then is the file decoded. A decode error propagates to
        /// both callers, which catch it.
        /// </summary>
        private void AddImage(System.IO.FileInfo fi)
        {
            if (fi == null || !fi.Exists)
            {
                if (FileNotExists != null)
                    FileNotExists(this, new EventArgs());
            }
            else
            {
                if (fi.Length > GrabSizeLimit)
                {
                    if (FileTooLarge != null)
                        FileTooLarge(this, fi);
                }
                else
                {

                    using (Bitmap bmpLoaded = new Bitmap(fi.FullName))
                    {
                        // The Image setter clones the bitmap, so disposing bmpLoaded at the end of
                        // the using block leaves the shown image intact.
                        Image = bmpLoaded;
                    }
                    ImageExtension = fi.Extension;

                    if (OnImageAdded != null)
                        OnImageAdded(this, new EventArgs());
                }
            }
        }

        /// <summary>
        /// Raises the cancelable OnImageAdding before showing the dialog. A veto or a dismissed
        /// dialog returns with no further event.
        /// </summary>
        private void AddImage()
        {
            try
            {
                CancelEventArgs ceArg = new CancelEventArgs();
                if (OnImageAdding != null)
                    OnImageAdding(this, ceArg);

                if (ceArg.Cancel) return;
                ceArg = null;

                System.IO.FileInfo fi = null;

                using (OpenFileDialog ofdImage = new OpenFileDialog())
                {
                    ofdImage.Filter = ImageFileFilter;

                    if (ofdImage.ShowDialog() == DialogResult.OK)
                    {
                        fi = new System.IO.FileInfo(ofdImage.FileName);
                    }
                    else
                    {
                        return;
                    }
                }

                AddImage(fi);
                fi = null;
            }
            catch { }
        }

        /// <summary>
        /// Does nothing without an image, and a veto from OnImageRemoving keeps it. Otherwise the
        /// image is disposed, and assigning null in finally runs SetImage even if Dispose throws,
        /// clearing IsToRemove and the Base64 text.
        /// </summary>
        private void RemoveImage()
        {
            if (Image == null) return;

            CancelEventArgs ceArg = new CancelEventArgs();
            if (OnImageRemoving != null)
                OnImageRemoving(this, ceArg);
            if (ceArg.Cancel) return;
            ceArg = null;

            try
            {
                Image.Dispose();
            }
            catch { }
            finally
            {
                Image = null;
            }

            ImageExtension = string.Empty;

            if (OnImageRemoved != null)
                OnImageRemoved(this, new EventArgs());
        }

        /// <summary>
        /// Single point where the shown image changes. The previous image is not disposed here;
        /// RemoveImage disposes it before assigning null.
        /// </summary>
        private void SetImage(Image img)
        {
            base.Image = img;
            IsToRemove = base.Image != null;

            if (base.Image == null)
                imageBase64 = string.Empty;
            else
                CalculateImageBase64();
        }

        #endregion

        #region Metodi statici pubblici

        /// <summary>
        /// Static helper with the same encoding as CalculateImageBase64. It returns an empty string
        /// for null input or any save failure.
        /// </summary>
        public static string ConvertImageBase64(Bitmap img)
        {
            string strImageBase64 = string.Empty;

            if (img == null) return strImageBase64;

            try
            {
                using (System.IO.MemoryStream m = new System.IO.MemoryStream())
                {
                    img.Save(m, img.RawFormat);
                    strImageBase64 = Convert.ToBase64String(m.ToArray());
                    m.Close();
                }
            }
            catch
            {
                strImageBase64 = System.String.Empty;
            }

            return strImageBase64;
        }

        #endregion
    }
}

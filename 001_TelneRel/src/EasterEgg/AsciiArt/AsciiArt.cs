/*
 * Shows a form's content as ASCII art. Initialize takes a screenshot of the form's single
 * top-level control, hides that control's children and docks a RichTextAscii over it with the
 * screenshot as its Image. The screenshot and the text box are held here until Dispose, which
 * Initialize hooks to the form's FormClosed event. Initialize returns false when a precondition
 * fails, and otherwise returns the result of RichTextAscii.Initialize.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TelneRel;
using TelneRel.ScreenCapture;

namespace TelneRel.EasterEgg.AsciiArt
{
    class AsciiArt : IEasterEgg, IDisposable
    {
        #region Attributes

        private Bitmap originalBitmap = null;
        private RichTextAscii txtEasterEgg;
        private string key = "001";

        #endregion

        #region Events

        public event RefreshRequest OnRefreshRequest;

        #endregion

        #region Constructors

        public AsciiArt() { }

        #endregion

        #region Methods

        /// <summary>
        /// The form must hold exactly one control, so a form holding two panels returns false
        /// before anything changes.
        /// </summary>
        public bool Initialize(Form form) 
        {
            bool result = false;
            // Sanity checks
            if (form == null) return result;
            if (form.Controls == null) return result;
            // We use the first form's control.
            if (form.Controls.Count != 1) return result;
            Control firstCtrl = form.Controls[0];
            if (firstCtrl == null) return result;
            if (firstCtrl.Controls == null) return result;

            // This part may get complicated: We need to
            // save the original control's screenshot
            // in order to render it in ascii art.
            originalBitmap = ScreenCapture.ScreenCapture.CaptureWindow(firstCtrl.Handle) as Bitmap;
            // The capture runs before the children are hidden below, so it shows the original
            // content. A result that is not a Bitmap becomes null through the as-cast and aborts
            // here.
            if (originalBitmap == null) return result;

            // Now we need to hide all the original controls
            foreach (Control ctrl in firstCtrl.Controls)
                ctrl.Visible = false;

            // We may proceed
            this.txtEasterEgg = new RichTextAscii();

            form.FormClosed += (sender, e) =>
                {
                    Dispose();
                };
            
            this.txtEasterEgg.Location = new Point(0, 0);
            this.txtEasterEgg.Name = "txtEasterEgg";
            this.txtEasterEgg.DetectUrls = false;
            this.txtEasterEgg.Font = new Font("Courier New", 4F, ((FontStyle)((FontStyle.Bold | FontStyle.Italic))),
                                   GraphicsUnit.Point, ((Byte)(0)));

            // Setting Dock = Fill after Add keeps this size matched to the host as the host
            // resizes.
            this.txtEasterEgg.Size = new Size(firstCtrl.Width, firstCtrl.Height);
            this.txtEasterEgg.TabIndex = 19;
            this.txtEasterEgg.TabStop = false;
            this.txtEasterEgg.Text = string.Empty;
            this.txtEasterEgg.Image = originalBitmap;
            this.txtEasterEgg.Visible = true;

            firstCtrl.Controls.Add(this.txtEasterEgg);
            this.txtEasterEgg.Dock = DockStyle.Fill;

            // The children stay hidden even when this returns false.
            result = this.txtEasterEgg.Initialize();

            return result;
        }

        public void Dispose()
        {
            // Separate try blocks let the bitmap be released even if disposing the text box
            // throws. Nulling the fields makes repeated calls harmless.
            try
            {
                if (txtEasterEgg != null)
                    this.txtEasterEgg.Dispose();
                this.txtEasterEgg = null;
            }
            catch { }

            try
            {
                if (originalBitmap != null)
                    this.originalBitmap.Dispose();
                this.originalBitmap = null;
            }
            catch { }
        }

        #endregion

        #region Properties

        public string Key
        { get { return key; } }

        #endregion
    }
}

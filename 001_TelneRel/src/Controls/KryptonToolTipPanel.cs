/*
 * A tooltip-style panel sizes itself to fit a title and an optional image below it. It paints a
 * gradient body, a border, the image and the title. Changing Title or Image calls ResizeControl,
 * which uses the cached title size sfTitle and sets imgRect. OnPaint first copies colours and
 * fonts from the current Krypton global palette, then draws using imgRect. Dispose frees only the
 * fonts this class created itself.
 */
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using ComponentFactory.Krypton.Navigator;

namespace TelneRel.Controls
{
    public class KryptonToolTipPanel : UserControl
    {
        #region Private members
        private Color myBorderColor = Color.Blue;
        private Font myTitleFont = new Font("Arial", 8, FontStyle.Bold);
        private Font myBodyFont = new Font("Arial", 6);
        private Color myBackColor = Color.LightYellow;
        private Color myTextColor = Color.Black;
        private StringFormat myTextFormat = new StringFormat();
        private SizeF sfTitle = SizeF.Empty;
        private string sTitle = string.Empty;
        private Image toolTipImage = null;
        /// <summary>
        /// Stays true while the fonts are the Arial ones created here. InitColors clears it once
        /// palette fonts take their place, so Dispose does not free those palette fonts.
        /// </summary>
        private bool myFontsOwned = true;
        /// <summary>
        /// ResizeControl sets this and leaves it empty when there is no image. OnPaint draws the
        /// image only when it is not empty.
        /// </summary>
        private Rectangle imgRect = new Rectangle();
        #endregion

        #region Public Properties
        /// <summary>
        /// Gets or sets the title
        /// </summary>
        public string Title
        {
            get { return sTitle; }
            set
            {
                // An equal title does nothing. Otherwise clearing sfTitle makes ResizeControl
                // measure the new text again.
                if (string.Compare(sTitle, value) == 0) return;

                sfTitle = SizeF.Empty;
                sTitle = value;
                ResizeControl();
            }
        }

        /// <summary>
        /// Gets or sets image
        /// </summary>
        public Image Image
        {
            get
            {
                return toolTipImage;
            }
            set
            {
                // Any assignment, including null, resizes the control; null drops the image area.
                toolTipImage = value;
                ResizeControl();
            }
        }
        #endregion
        #region Overrides

        protected override void OnPaint(PaintEventArgs e)
        {
            try
            {
                // Colours and fonts are read from the palette again on every paint, so palette
                // changes appear at the next repaint.
                InitColors();

                // Antialiased text and shapes are used only when the palette's colour table does
                // not use system colours.
                if (KryptonManager.CurrentGlobalPalette != null
                    && !((ProfessionalColorTable)KryptonManager.CurrentGlobalPalette.ColorTable).UseSystemColors)
                {
                    e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                    e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                }

                Rectangle r = new Rectangle(0, 0, this.Size.Width, this.Size.Height);
                // The body runs from a lighter shade of the back colour at the top to the back
                // colour itself at the bottom.
                using (System.Drawing.Drawing2D.LinearGradientBrush bodyBrush = new System.Drawing.Drawing2D.LinearGradientBrush(
                    r,
                    ControlPaint.Light(myBackColor),
                    myBackColor,
                    System.Drawing.Drawing2D.LinearGradientMode.Vertical))
                {
                    e.Graphics.FillRectangle(bodyBrush, r);
                }

                // Width and height are reduced by one so the right and bottom border lines fall
                // inside the control.
                Rectangle border = new Rectangle(r.X, r.Y, r.Width - 1, r.Height - 1);
                using (System.Drawing.Drawing2D.LinearGradientBrush borderBrush = new System.Drawing.Drawing2D.LinearGradientBrush(
                    border,
                    myBorderColor,
                    myBorderColor,
                    System.Drawing.Drawing2D.LinearGradientMode.Vertical))
                {
                    using (Pen borderPen = new Pen(borderBrush, 1))
                    {
                        e.Graphics.DrawRectangle(borderPen, border);
                    }
                }

                myTextFormat.LineAlignment = StringAlignment.Center;
                if ((toolTipImage != null) && !imgRect.IsEmpty)
                {
                    e.Graphics.DrawImage(toolTipImage, imgRect);
                    // With an image present, the title is aligned to the top of the control
                    // instead of centred, so it stays above the image.
                    myTextFormat.LineAlignment = StringAlignment.Near;
                }
                                
                myTextFormat.Trimming = StringTrimming.None;
                myTextFormat.Alignment = StringAlignment.Center;
                using (SolidBrush titleBrush = new SolidBrush(myTextColor))
                {
                    e.Graphics.DrawString(
                        sTitle,
                        myTitleFont,
                        titleBrush,
                        r,
                        myTextFormat);
                }
            }
            catch
            {
                // If any step of the custom drawing throws, the base painting is used instead.
                base.OnPaint(e);
            }
        }

        protected override void Dispose(bool disposing)
        {
            // The format and both fonts, if still owned, are released whether or not disposing is true.
            if (myTextFormat != null)
                myTextFormat.Dispose();
            myTextFormat = null;
            if (myFontsOwned && myTitleFont != null)
                myTitleFont.Dispose();
            myTitleFont = null;
            if (myFontsOwned && myBodyFont != null)
                myBodyFont.Dispose();
            myBodyFont = null;
            base.Dispose(disposing);
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Calcula el tamaño de la fuente utilizada para el título
        /// </summary>
        private void CalculateTitle()
        {
            // A measured size is reused as is. Measuring happens only when no size is cached, the
            // title has text and a title font exists; on failure the size stays empty.
            if (!sfTitle.IsEmpty) return;
            if (string.IsNullOrEmpty(sTitle)) return;
            if (myTitleFont == null) return;
            try
            {
                using (Graphics g = this.CreateGraphics())
                {
                    sfTitle = g.MeasureString(sTitle, myTitleFont);
                }
            }
            catch
            {
                sfTitle = SizeF.Empty;
            }
        }

        /// <summary>
        /// Redimensiona el control
        /// </summary>
        private void ResizeControl()
        {
            if (sfTitle.IsEmpty)
                CalculateTitle();
            // An empty title or a failed measurement falls back to 100x16.
            if (sfTitle.IsEmpty)
                sfTitle = new SizeF(100, 16);

            Size sBounds = sfTitle.ToSize();
            imgRect = Rectangle.Empty;

            // With an image, the width becomes the image width and the height is title plus image.
            // Example: a 100x16 title and a 32x32 image give a 32x48 control and an image
            // rectangle at (0, 16) sized 32x32.
            if (toolTipImage != null)
            {
                // The image goes directly below the title area. With an image, the control's width
                // becomes the image width.
                imgRect = new Rectangle(0, sBounds.Height, this.toolTipImage.Width, this.toolTipImage.Height);
                sBounds.Width = this.toolTipImage.Width;
                sBounds.Height += this.toolTipImage.Height;
            }

            this.Size = sBounds;            
        }

        /// <summary>
        /// Inicializa los colores
        /// </summary>
        private void InitColors()
        {
            IPalette palette = KryptonManager.CurrentGlobalPalette;
            // Without a global palette, the current colours and fonts are kept.
            if (palette == null)
                return;

            myBackColor = palette.GetBackColor1(PaletteBackStyle.InputControlStandalone, PaletteState.Normal);
            myBorderColor = palette.GetBackColor1(PaletteBackStyle.InputControlFormLowProfile, PaletteState.Normal);
            myTextColor = palette.GetContentShortTextColor1(PaletteContentStyle.LabelSuperTip, PaletteState.Normal);
            // This is cleared before the fonts are replaced, so the palette's fonts are never
            // freed in Dispose.
            myFontsOwned = false;
            myBodyFont = palette.GetContentShortTextFont(PaletteContentStyle.LabelNormalStatus, PaletteState.Normal);
            myTitleFont = palette.GetContentShortTextFont(PaletteContentStyle.LabelSuperTip, PaletteState.Normal);
            palette = null;
        }
        #endregion
    }
}

/*
 * Paints an image of the box's Text over the native RichTextBox paint. Helpers.TextToImage builds
 * that image from colours and a font size read off the Krypton global palette. Line-scroll and
 * wheel messages shift a vertical offset y by 10 pixels and invalidate the control, and Painting
 * clamps y before drawing. InitColors runs in the constructor and again once the handle exists.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.EasterEgg.Braille
{
    class BrailleRichTextBox : RichTextBox
    {
        private const int SB_LINEUP = 0;
        private const int SB_LINEDOWN = 1;

        private Color back;
        private Color fore;

        private int size;

        private int y;
        private int x;

        #region Properties
        public bool DrawBlanks
        { get; set; }
        #endregion

        #region Constructors

        public BrailleRichTextBox()
        {
            x = 0;
            y = 0;
            this.InitColors();
        }

        #endregion

        #region Methods
        #region Overriden Methods

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            this.InitColors();
        }

        protected override void WndProc(ref Message m)
        {
            base.WndProc(ref m);
            // The image is drawn after base.WndProc, so it covers the native paint.
            if (m.Msg == 15) //OnPaint
            {
                using (var g = Graphics.FromHwnd(this.Handle))
                {
                    this.Painting(g);
                }
            }
            else if (m.Msg == 256 && (m.WParam == (IntPtr)Keys.Down || m.WParam == (IntPtr)Keys.End)) //Down or End
            {
                //Nothing
                return;
            }

            else if (m.Msg == 277 && (m.WParam == (IntPtr)SB_LINEUP || m.WParam == (IntPtr)SB_LINEDOWN)) //ScrollVerti
            {
                // SB_LINEUP (0) gives y += 10 and SB_LINEDOWN (1) gives y -= 10, so the image
                // moves down when scrolling up.
                if (m.WParam.ToInt32() > 0)
                    y -= 10;
                else
                    y += 10;
                this.Invalidate();
            }
            else if (m.Msg == 0x20A) //MouseWheel
            {
                // The high word of WParam is the signed wheel delta, and a positive delta raises
                // y. The clamp in Painting then keeps y in range.
                if (unchecked((short)((m.WParam.ToInt64() >> 16) & 0xFFFF)) > 0)
                    y += 10;
                else
                    y -= 10;
                this.Invalidate();
            }
        }
        #endregion

        private void Painting(Graphics g)
        {
            if (size <= 0 || string.IsNullOrEmpty(this.Text))
                return;

            using(var bitmap = Helpers.TextToImage(this.Text, size, back, fore, this.DrawBlanks))
            {
                if (y > 0)
                    y = 0;

                // With Bounds.Height 200 and a 500-pixel bitmap, y stays within [-300, 0]. A
                // 100-pixel bitmap forces y to 100, which pins the image to the bottom.
                if (y < this.Bounds.Height - bitmap.Height)
                    y = this.Bounds.Height - bitmap.Height;

                g.DrawImage(bitmap, x, y);
            }
        }

        private void InitColors()
        {
            back = KryptonManager.CurrentGlobalPalette.GetBackColor1(PaletteBackStyle.PanelBreadCrumb, PaletteState.Normal);
            fore = KryptonManager.CurrentGlobalPalette.GetContentShortTextColor1(PaletteContentStyle.LabelItalicMediumGrey, PaletteState.Normal);
            // A palette font of 4 points or less gives size <= 0, and Painting then draws nothing.
            this.size = (int)KryptonManager.CurrentGlobalPalette.GetContentShortTextFont(PaletteContentStyle.LabelItalicMediumGrey, PaletteState.Normal).Size - 4;
        }
        #endregion
    }
}

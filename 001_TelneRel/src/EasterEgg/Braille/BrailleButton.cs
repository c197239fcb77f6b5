/*
 * A Krypton button that paints its text as dot cells over the normal button face. Colours and a
 * cell size are read from the global Krypton palette when it is built and again on every palette
 * change. OnPaint first lets the button draw itself, then passes those values to
 * Helpers.TextToImage, sizes the image to the client area minus margins, and centres it.
 */
using ComponentFactory.Krypton.Toolkit;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Braille
{
    internal class BrailleButton : KryptonButton
    {
        #region Strings
        #endregion

        #region Ints
        private int size;
        #endregion

        #region Colors
        private Color back;
        private Color fore;
        #endregion

        #region Constructors
        public BrailleButton()
            : base()
        {
            InitColors();
        }
        #endregion

        #region Properties
        public bool DrawBlanks { get; set; }
        #endregion

        #region Methods
        protected override void OnPaletteChanged(EventArgs e)
        {
            base.OnPaletteChanged(e);
            InitColors();
        }
        protected override void OnPaint(PaintEventArgs e)
        {
            // size is the palette font size truncated to int, minus 5, so a 13pt font gives 8.
            // Fonts under 6pt give zero or less, and the button then paints as an ordinary Krypton
            // button.
            if (size <= 0)
            {
                base.OnPaint(e); return;
            }
            base.OnPaint(e);
            if (string.IsNullOrEmpty(base.Text)) return;
            using (Bitmap bitmap = Helpers.TextToImage(base.Text, size, new Size(base.Width - base.Margin.Horizontal, base.Height - base.Margin.Vertical), back, fore, DrawBlanks))
            {
                // Centres the image. A width of 100 with a horizontal margin of 6 gives a 94-pixel
                // image drawn at x = (100 - 94) / 2 = 3.
                e.Graphics.DrawImage(bitmap, (base.Width - bitmap.Width) / 2, (base.Height - bitmap.Height) / 2);
            }
        }
        private void InitColors()
        {
            // The Alternate style reads the ButtonAlternate palette entries and every other style
            // reads the ButtonStandalone ones, all in the Normal state.
            if (base.ButtonStyle == ButtonStyle.Alternate)
            {
                back = KryptonManager.CurrentGlobalPalette.GetBackColor1(PaletteBackStyle.ButtonAlternate, PaletteState.Normal);
                fore = KryptonManager.CurrentGlobalPalette.GetContentShortTextColor1(PaletteContentStyle.ButtonAlternate, PaletteState.Normal); 
                size = (int)KryptonManager.CurrentGlobalPalette.GetContentShortTextFont(PaletteContentStyle.ButtonAlternate, PaletteState.Normal).Size - 5;
            }
            else
            {
                back = KryptonManager.CurrentGlobalPalette.GetBackColor1(PaletteBackStyle.ButtonStandalone, PaletteState.Normal);
                fore = KryptonManager.CurrentGlobalPalette.GetContentShortTextColor1(PaletteContentStyle.ButtonStandalone, PaletteState.Normal);
                size = (int)KryptonManager.CurrentGlobalPalette.GetContentShortTextFont(PaletteContentStyle.ButtonStandalone, PaletteState.Normal).Size - 5;
            }
        }
        #endregion
    }
}

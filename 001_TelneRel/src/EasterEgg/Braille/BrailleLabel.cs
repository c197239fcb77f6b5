/*
 * A Krypton label that draws its text as dot cells. It reads colours and cell size from the global
 * palette when built and on each palette change. OnPaint draws the Helpers.TextToImage bitmap at
 * the top-left corner and then resizes the label to that bitmap, which is why AutoSize is switched
 * off.
 */
using ComponentFactory.Krypton.Toolkit;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Braille
{
    internal class BrailleLabel : KryptonLabel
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
        public BrailleLabel()
            : base()
        {
            base.AutoSize = false;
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
            // With a cell size of zero or less, or with no text, the label paints as a plain
            // Krypton label.
            if (size <= 0)
            {
                base.OnPaint(e); return;
            }
            if (string.IsNullOrEmpty(base.Text))
            {
                base.OnPaint(e); return;
            }
            using (Bitmap bitmap = Helpers.TextToImage(base.Text, size, back, fore, DrawBlanks))
            {
                e.Graphics.DrawImage(bitmap, 0, 0);
                // Resizing makes the control exactly as large as its cells: one line of three
                // characters at size 8 gives 66 by 30.
                base.Size = new Size(bitmap.Width, bitmap.Height);
            }
        }
        private void InitColors()
        {
            // The back colour always comes from TextLabelInherit. Only the PanelCaption style
            // switches the text colour and font source to LabelPanelCaption.
            back = KryptonManager.CurrentGlobalPalette.GetBackColor1(PaletteBackStyle.TextLabelInherit, PaletteState.Normal);
            if (base.LabelStyle == LabelStyle.PanelCaption)
            {
                fore = KryptonManager.CurrentGlobalPalette.GetContentShortTextColor1(PaletteContentStyle.LabelPanelCaption, PaletteState.Normal);
                size = (int)KryptonManager.CurrentGlobalPalette.GetContentShortTextFont(PaletteContentStyle.LabelPanelCaption, PaletteState.Normal).Size - 5;
            }
            else
            {
                fore = KryptonManager.CurrentGlobalPalette.GetContentShortTextColor1(PaletteContentStyle.LabelNormalControl, PaletteState.Normal);
                size = (int)KryptonManager.CurrentGlobalPalette.GetContentShortTextFont(PaletteContentStyle.LabelNormalControl, PaletteState.Normal).Size - 5;
            }
        }
        #endregion
    }
}

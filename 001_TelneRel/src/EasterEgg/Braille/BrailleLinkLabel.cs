/*
 * A Krypton link label drawn as dot cells with an underline. It gets its colours and cell size
 * from the global palette at construction and on every palette change. OnPaint draws the
 * Helpers.TextToImage bitmap at the top-left, resizes the control to that bitmap, and then rules a
 * line along the bottom pixel row in the text colour.
 */
using ComponentFactory.Krypton.Toolkit;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Braille
{
    internal class BrailleLinkLabel : KryptonLinkLabel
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
        public BrailleLinkLabel()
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
            // Falls back to the plain link label when the cell size is zero or less or when there
            // is no text.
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
                base.Size = new Size(bitmap.Width, bitmap.Height);
            }
            // This runs after the resize, so the underline uses the new size. At 66 by 30 with
            // left and right margins of 3, it spans x 3 to 63 on row 29.
            using (Pen pen = new Pen(fore))
            {
                e.Graphics.DrawLine(pen, new Point(base.Margin.Left, base.Size.Height - 1), new Point(base.Size.Width - base.Margin.Right, base.Size.Height - 1));
            }
        }
        private void InitColors()
        {
            back = KryptonManager.CurrentGlobalPalette.GetBackColor1(PaletteBackStyle.TextLabelInherit, PaletteState.Normal);
            if (base.LabelStyle == LabelStyle.PanelCaption)
            {
                // The dots and underline take the text colour of the CheckedTracking state, while
                // the font size still comes from the Normal state.
                fore = KryptonManager.CurrentGlobalPalette.GetContentShortTextColor1(PaletteContentStyle.LabelPanelCaption, PaletteState.CheckedTracking);
                size = (int)KryptonManager.CurrentGlobalPalette.GetContentShortTextFont(PaletteContentStyle.LabelPanelCaption, PaletteState.Normal).Size - 5;
            }
            else
            {
                fore = KryptonManager.CurrentGlobalPalette.GetContentShortTextColor1(PaletteContentStyle.LabelNormalControl, PaletteState.CheckedTracking);
                size = (int)KryptonManager.CurrentGlobalPalette.GetContentShortTextFont(PaletteContentStyle.LabelNormalControl, PaletteState.Normal).Size - 5;
            }
        }
        #endregion
    }
}

/*
 * Check button that paints, inside a 2-pixel margin over its own Krypton button face, a
 * checkerboard of two palette colors with its text centered on top, drawn through a GraphicText
 * object. InitColors takes the two colors and the Font from the current global Krypton palette. It
 * runs at construction, on the control's own palette change and on every global palette change,
 * which the control subscribes to until Dispose. OnResize and SquareSize keep sSquare in step with
 * the square size. PaintPreview does the drawing for OnPaint and for GetPreview, which renders the
 * same picture into a 150x150 bitmap with no margin.
 */
using System;
using Syst = System;
using System.Drawing;
using System.Windows.Forms;
using Krypton = ComponentFactory.Krypton.Toolkit;
using TelneRel.Functions.Drawing;

namespace TelneRel.Controls
{
    public class PreviewTextCheckButton : Krypton.KryptonCheckButton
    {
        #region Default variables

        /// <summary>
        /// Text painter; SetGraphicText replaces it, and when it is null the preview shows only the
        /// checkerboard.
        /// </summary>
        private GraphicText gt = new GraphicText();
        /// <summary>
        /// cAlternate fills the whole area and cNormal fills every other square; InitColors sets
        /// both from disabled-state button back colors.
        /// </summary>
        private Color cAlternate;
        private Color cNormal;
        private Size sSquare;
        private int iWidth = 100;
        private int iHeight = 100;
        /// <summary>
        /// Size of the bitmap that the parameterless GetPreview renders.
        /// </summary>
        private Size previewSize = new Size(150, 150);

        #endregion

        #region Variables

        /// <summary>
        /// Text drawn in the preview; the setter ignores null or empty values, so the last
        /// non-empty text stays, and it repaints on change.
        /// </summary>
        private string _text = "Aa";
        public override string Text
        {
            get { return _text; }
            set
            {
                if (string.IsNullOrEmpty(value)) return;
                _text = value;
                Invalidate();
            }
        }

        private int _squareSize = 5;
        public int SquareSize
        {
            get { return _squareSize; }
            set
            {
                // Must be positive, because it divides Width and Height here and is the step of
                // the paint loops; sSquare is rebuilt at once, so a value of 8 gives 8x8 squares
                // on the next paint.
                _squareSize = value;
                iWidth = Width / _squareSize + 1;
                iHeight = Height / _squareSize + 1;
                sSquare = new Size(_squareSize, _squareSize);
                Invalidate();
            }
        }

        /// <summary>
        /// When true, the text is drawn in Font as it is; when false, a font fitted to the paint
        /// area is used.
        /// </summary>
        public bool Sizable { get; set; }

        #endregion

        #region Builder & Destroyer

        public PreviewTextCheckButton()
            : base()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            UpdateStyles();
            BackColor = Color.Transparent;

            // The manager's event is static, so this subscription keeps a reference to the control
            // until Dispose removes it.
            Krypton.KryptonManager.GlobalPaletteChanged += new EventHandler(KryptonManager_GlobalPaletteChanged);

            InitColors();
        }

        ~PreviewTextCheckButton()
        {
            Krypton.KryptonManager.GlobalPaletteChanged -= new System.EventHandler(KryptonManager_GlobalPaletteChanged);
        }

        protected override void Dispose(bool disposing)
        {
            // Removing with a new delegate instance works because delegates compare equal by
            // target and method.
            if (disposing)
                Krypton.KryptonManager.GlobalPaletteChanged -= new System.EventHandler(KryptonManager_GlobalPaletteChanged);
            base.Dispose(disposing);
        }

        #endregion

        #region Functions

        public void SetGraphicText(GraphicText g)
        {
            // Same GraphicText as before, so there is nothing to repaint.
            if (gt == g) return;
            gt = g;
            Invalidate();
        }
        
        public Image GetPreview()
        {
            // The caller owns the returned Bitmap and should dispose it.
            return GetPreview(previewSize);
        }

        #endregion

        #region Events

        protected override void OnPaletteChanged(EventArgs e)
        {
            base.OnPaletteChanged(e);
            InitColors();
        }

        protected override void OnResize(EventArgs eventargs)
        {
            base.OnResize(eventargs);

            iWidth = Width / _squareSize + 1;
            iHeight = Height / _squareSize + 1;
            sSquare = new Size(_squareSize, _squareSize);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (e == null || e.Graphics == null) return;
            // The Krypton button face is painted first; the preview then covers it, leaving only
            // the 2-pixel margin visible.
            base.OnPaint(e);
            System.Drawing.Graphics g = e.Graphics;
            System.Drawing.Drawing2D.GraphicsState gSave = g.Save();

            try
            {
                int iMargin = 2;
                // For example, a 100x100 button gives the area (2, 2, 95, 95).
                PaintPreview(g, new Rectangle(iMargin, iMargin, Width - (iMargin * 2) - 1, Height - (iMargin * 2) - 1), iMargin);
            }
            catch { base.OnPaint(e); }
            finally { if (g != null && gSave != null) g.Restore(gSave); }
            g = null;
            gSave = null;
        }

        #endregion

        #region Private functions

        /// <summary>This event will be called if change any value of Krypton palette</summary>
        /// <param name="sender">Sender of the event</param>
        /// <param name="e">Any information of the event</param>
        private void KryptonManager_GlobalPaletteChanged(object sender, System.EventArgs e)
        {
            InitColors();
        }

        /// <summary>This function will initializate the Color defined.</summary>
        private void InitColors()
        {
            Krypton.IPalette p = Krypton.KryptonManager.CurrentGlobalPalette;
            if (p == null) return;
            cAlternate = p.GetBackColor1(Krypton.PaletteBackStyle.ButtonCommon, Krypton.PaletteState.Disabled);
            cNormal = p.GetBackColor1(Krypton.PaletteBackStyle.ButtonCommonAlternate, Krypton.PaletteState.Disabled);
            // Font is also taken from the palette, so a Font assigned directly is overwritten at
            // the next palette change.
            Font = p.GetContentShortTextFont(Krypton.PaletteContentStyle.ButtonCommon, Krypton.PaletteState.Disabled);
            p = null;
            Invalidate();
        }

        private Image GetPreview(Size sz)
        {
            Bitmap bmp = new Bitmap(sz.Width, sz.Height);
            using(Graphics g = Graphics.FromImage(bmp))
            {
                // Margin 0 here, so the bitmap has no border strip and the checkerboard starts at
                // its corner.
                PaintPreview(g, new Rectangle(0, 0, sz.Width, sz.Height), 0);
            }
            return bmp;
        }

        private void PaintPreview(Graphics g, Rectangle area, int iMargin)
        {
            if (g == null) return;
            if (area.IsEmpty) return;

            // Anti-aliasing and ClearType are applied only when the palette uses its own colors
            // rather than system colors; in OnPaint, g.Save undoes these settings afterwards.
            if (Krypton.KryptonManager.CurrentGlobalPalette != null && !Krypton.KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
            {
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            }

            using (SolidBrush brBg = new SolidBrush(cAlternate))
            {
                g.FillRectangle(brBg, area);
            }

            // The loops run from the margin up to area.Width and area.Height; with margin 2, width
            // 95 and size 5, x takes 2, 7 and so on up to 92, and that last square ends at 97, the
            // area's right edge.
            for (int x = iMargin; x < area.Width; x += _squareSize)
            {
                for (int y = iMargin; y < area.Height; y += _squareSize)
                {
                    // A square is filled when its column and row indices have the same parity, so
                    // neighbouring squares alternate.
                    bool b = (((x - iMargin) / _squareSize + (y - iMargin) / _squareSize) % 2 == 0);

                    // Trace with margin 2 and size 5: x=7, y=2 gives 1+0, which is odd, so the
                    // cell keeps cAlternate; x=7, y=7 gives 1+1, which is even, so it is filled
                    // with cNormal.
                    if (b)
                    {
                        using (SolidBrush br = new SolidBrush(cNormal))
                        {
                            g.FillRectangle(br, new Rectangle(new Point(x, y), sSquare));
                        }
                    }
                }
            }
         
            // Text drawing stops quietly when there is no text, font or GraphicText; the
            // checkerboard has already been drawn.
            if (string.IsNullOrEmpty(_text)) return;
            if (Font == null) return;
            if (gt == null) return;

            using (var sf = new StringFormat())
            {
                // Centered in both directions, so the text sits in the middle of the area.
                sf.Alignment = StringAlignment.Center;
                sf.LineAlignment = StringAlignment.Center;
                if (Sizable)
                {
                    gt.Draw(g, _text, Font, area, sf);
                }
                else
                {
                    // The fitted font is disposed after drawing, so GetFixedFont must return a
                    // font that this method may dispose, not the control's own Font.
                    using (Font f = TelneRel.Functions.Drawing.LibDrawing.GetFixedFont(ref g, _text, area.Size, Font))
                    {
                        gt.Draw(g, _text, f, area, sf);
                    }
                }
            }
            
            
        }
        #endregion
    }
}

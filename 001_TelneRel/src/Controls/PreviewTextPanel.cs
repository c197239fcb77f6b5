/*
 * Panel that fills its whole client area with a two-color checkerboard and centered sample text,
 * painting it all in OnPaint without drawing the Krypton panel background first, and showing
 * PreviewText rather than Text. Colors and Font come from the current global Krypton palette
 * through InitColors. InitColors is rerun on palette changes while the static GlobalPaletteChanged
 * subscription lasts, which is until Dispose. OnResize rebuilds sSquare from SquareSize and
 * repaints, and the text is drawn by the GraphicText set through SetGraphicText.
 */
using System;
using Syst = System;
using System.Drawing;
using System.Windows.Forms;
using Krypton = ComponentFactory.Krypton.Toolkit;
using TelneRel.Functions.Drawing;

namespace TelneRel.Controls
{
    public class PreviewTextPanel : Krypton.KryptonPanel
    {
        #region Default variables

        /// <summary>
        /// SetGraphicText accepts null, and then only the checkerboard is painted.
        /// </summary>
        private GraphicText gt = new GraphicText();
        private Color cAlternate;
        private Color cNormal;
        private Size sSquare;
        private int iWidth = 100;
        private int iHeight = 100;

        #endregion

        #region Variables

        /// <summary>
        /// Kept apart from Control.Text; null or empty assignments are ignored, and any other value
        /// repaints.
        /// </summary>
        private string _text = "Aa";
        public string PreviewText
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
            // Must be positive, because OnResize divides by it and the paint loops step by it; the
            // value is only stored, and the filled squares take the new size when OnResize next
            // rebuilds sSquare.
            set { _squareSize = value; }
        }

        /// <summary>
        /// True keeps Font as it is; false fits a font to the panel size before drawing.
        /// </summary>
        public bool Sizable { get; set; }

        #endregion

        #region Builder & Destroyer

        public PreviewTextPanel()
            : base()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);
            SetStyle(ControlStyles.ResizeRedraw, true);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            UpdateStyles();
            BackColor = Color.Transparent;

            // Static event, so the manager holds this panel until Dispose unsubscribes it.
            Krypton.KryptonManager.GlobalPaletteChanged += new EventHandler(KryptonManager_GlobalPaletteChanged);

            InitColors();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Krypton.KryptonManager.GlobalPaletteChanged -= new EventHandler(KryptonManager_GlobalPaletteChanged);
            base.Dispose(disposing);
        }

        ~PreviewTextPanel()
        {
            Krypton.KryptonManager.GlobalPaletteChanged -= new System.EventHandler(KryptonManager_GlobalPaletteChanged);
        }

        #endregion

        #region Functions

        public void SetGraphicText(GraphicText g)
        {
            if (gt == g) return;
            gt = g;
            Invalidate();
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
            System.Drawing.Graphics g = e.Graphics;
            // Saved so that the smoothing and text hints set below are undone in finally,
            // including after the early returns inside try.
            System.Drawing.Drawing2D.GraphicsState gSave = g.Save();

            // Any exception while drawing falls back to the base KryptonPanel painting, and
            // finally still restores the Graphics state.
            try
            {
                if (Krypton.KryptonManager.CurrentGlobalPalette != null && !Krypton.KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
                {
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                    g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                }

                // The full client rectangle with no margin, unlike the check button's 2-pixel
                // inset.
                Rectangle r = new Rectangle(0, 0, Width, Height);

                using (SolidBrush brBg = new SolidBrush(cAlternate))
                {
                    g.FillRectangle(brBg, r);
                }
                // The loops start at 0, so x / _squareSize is the column index directly; with size
                // 5, x=10 and y=5 give 2+1, which is odd, so that cell keeps the background.
                for (int x = 0; x < Width; x += _squareSize)
                {
                    for (int y = 0; y < Height; y += _squareSize)
                    {
                        // A square is filled when its column and row indices have the same
                        // parity, so neighbouring squares alternate.
                        bool b = ((x / _squareSize + y / _squareSize) % 2 == 0);
                        if (b)
                        {
                            using (SolidBrush br = new SolidBrush(cNormal))
                            {
                                g.FillRectangle(br, new Rectangle(new Point(x, y), sSquare));
                            }
                        }
                    }
                }
              
                // Returning here still runs finally and leaves the checkerboard without text.
                if (string.IsNullOrEmpty(_text)) return;
                if (Font == null) return;
                if (gt == null) return;
                
                using (var sf = new StringFormat())
                {
                    sf.Alignment = StringAlignment.Center;
                    sf.LineAlignment = StringAlignment.Center;
                    if (Sizable)
                    {
                        gt.Draw(g, _text, Font, r, sf);
                    }
                    else
                    {
                        // The font is fitted against Bounds.Size, which has the same width and
                        // height as r; it is disposed after this one draw.
                        using (Font f = TelneRel.Functions.Drawing.LibDrawing.GetFixedFont(ref g, _text, Bounds.Size, Font))
                        {
                            gt.Draw(g, _text, f, r, sf);
                        }
                    }
                }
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
            // cAlternate becomes the background and cNormal the squares, both read from
            // disabled-state button colors.
            cAlternate = p.GetBackColor1(Krypton.PaletteBackStyle.ButtonCommon, Krypton.PaletteState.Disabled);
            cNormal = p.GetBackColor1(Krypton.PaletteBackStyle.ButtonCommonAlternate, Krypton.PaletteState.Disabled);
            // Font follows the palette, so a Font set by hand lasts only until the next palette
            // change.
            Font = p.GetContentShortTextFont(Krypton.PaletteContentStyle.ButtonCommon, Krypton.PaletteState.Disabled);
            p = null;
            Invalidate();
        }

        #endregion
    }
}

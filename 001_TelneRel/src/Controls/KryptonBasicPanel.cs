using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    /// <summary>
    /// A panel in the colours of the global palette: a gradient background, an optional border
    /// and an optional caption (TextValue) placed by TextAlign. The "alternative" flags draw the
    /// border or the caption in the palette's checked colour.
    /// </summary>
    public class KryptonBasicPanel : KryptonPanel
    {
        private Color cClient, cNormal, cAlternative, cNotAlternative, cText;

        public KryptonBasicPanel()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor, true);
            InitColors();
        }

        public int BorderWidth { get; set; }
        public LinearGradientMode GradientMode { get; set; } = LinearGradientMode.Vertical;
        public bool IsBorderAlternative { get; set; }
        public bool IsTextAlternative { get; set; }
        public ContentAlignment TextAlign { get; set; } = ContentAlignment.TopCenter;
        public string TextValue { get; set; }

        private void InitColors()
        {
            IPalette p = KryptonManager.CurrentGlobalPalette;
            cClient = p.GetBackColor1(PaletteBackStyle.PanelClient, PaletteState.Normal);
            cNormal = p.GetBackColor2(PaletteBackStyle.PanelClient, PaletteState.Normal);
            cAlternative = p.ColorTable.ButtonCheckedGradientBegin;
            cNotAlternative = p.ColorTable.OverflowButtonGradientEnd;
            cText = p.GetContentShortTextColor1(PaletteContentStyle.LabelNormalControl, PaletteState.Normal);
        }

        protected override void OnPaletteChanged(EventArgs e)
        {
            InitColors();
            base.OnPaletteChanged(e);
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            Rectangle inner = new Rectangle(1, 1, Math.Max(1, Width - 2), Math.Max(1, Height - 2));
            using (LinearGradientBrush brush = new LinearGradientBrush(inner, cClient, cNormal, GradientMode))
                e.Graphics.FillRectangle(brush, inner);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle area = new Rectangle(0, 0, Width - 1, Height - 1);
            if (BorderWidth > 0)
                using (Pen pen = new Pen(IsBorderAlternative ? cAlternative : cNotAlternative, BorderWidth))
                    e.Graphics.DrawRectangle(pen, area);
            if (string.IsNullOrEmpty(TextValue)) return;
            // ContentAlignment is one bit per place: 1, 2, 4 the top row, 16, 32, 64 the middle
            // and 256, 512, 1024 the bottom; left, centre and right within each row.
            int bits = (int)TextAlign;
            using (StringFormat sf = new StringFormat())
            using (Brush brush = new SolidBrush(IsTextAlternative ? cAlternative : cText))
            {
                sf.Alignment = (bits & 0x111) != 0 ? StringAlignment.Near : (bits & 0x222) != 0 ? StringAlignment.Center : StringAlignment.Far;
                sf.LineAlignment = (bits & 0x7) != 0 ? StringAlignment.Near : (bits & 0x70) != 0 ? StringAlignment.Center : StringAlignment.Far;
                e.Graphics.DrawString(TextValue, Font, brush, area, sf);
            }
        }
    }
}

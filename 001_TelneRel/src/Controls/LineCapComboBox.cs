/*
 * Lists the GDI+ LineCap values other than Custom in an owner-drawn combo box, each shown as a
 * thick line ending in that cap. Colours for the line and for the focused item's gradient come
 * from the global Krypton palette at construction and are reread when the global palette changes,
 * and palette paint notifications repaint the control. SelectedLineCap maps between the selected
 * item and a LineCap.
 */
using System;
using System.Linq;
using System.ComponentModel.Design;
using System.ComponentModel;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using System.Drawing.Design;
using System.Drawing;
using System.Drawing.Drawing2D;


namespace TelneRel.Controls
{
    public class LineCapComboBox : KryptonComboBox
    {
        #region Declaration

        /// <summary>
        /// Palette the colours come from; InitColors subscribes to its PalettePaint event.
        /// </summary>
        private IPalette _palette;
        private PaletteRedirect _paletteRedirect;
        /// <summary>
        /// Focused-item gradient and line colour; they stay Color.Empty when there is no palette.
        /// </summary>
        private Color _gradientStartColor;
        private Color _gradientEndColor;
        private Color _gradientMiddleColor;
        private Color _textColor;

        #endregion

        #region Public

        public LineCap SelectedLineCap
        {
            get
            {
                // With nothing selected the getter reports Flat rather than failing on a null
                // cast.
                if (base.SelectedItem == null)
                    return LineCap.Flat;
                return (LineCap)base.SelectedItem;
            }
            set
            {
                // Linear search over the items; a value not in the list, such as Custom, leaves
                // the selection unchanged.
                for (int i = 0; i < base.Items.Count; i++)
                {
                    if (((LineCap)base.Items[i]) == value)
                    {
                        base.SelectedIndex = i;
                        break;
                    }
                }
            }
        }
        #endregion

        #region Graphics

        public LineCapComboBox()
        {
            // Each line cap is listed and drawn by OnDrawItem, in the global palette's colours.
            _palette = KryptonManager.CurrentGlobalPalette;
            _paletteRedirect = new PaletteRedirect();
            InitColors();
            DrawMode = DrawMode.OwnerDrawFixed;
            DrawItem += OnDrawItem;
            FillItems();
        }

        /// <summary>
        /// Subscribes to PalettePaint and reads the colours used by OnDrawItem;
        /// OnGlobalPaletteChanged unsubscribes from the old palette before calling this again.
        /// </summary>
        private void InitColors()
        {
            if (_palette != null)
            {
                _palette.PalettePaint += new EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);

                // Initialise gradient colors from palette colors
                _gradientStartColor = _palette.GetBackColor2(PaletteBackStyle.GridHeaderColumnList, PaletteState.Tracking);

                _gradientMiddleColor = _palette.GetBackColor1(PaletteBackStyle.GridHeaderColumnList,
                                                             PaletteState.CheckedNormal);

                _gradientEndColor = _palette.GetBackColor2(PaletteBackStyle.GridHeaderColumnList,
                                                           PaletteState.CheckedNormal);


                _textColor = _palette.ColorTable.MenuItemText;
            }
        }
        #endregion

        /// <summary>
        /// Fills the list in Enum.GetValues order, which sorts by numeric value, so Flat comes
        /// first and is the item selected. In the designer the list stays empty.
        /// </summary>
        private void FillItems()
        {
            base.Items.Clear();

            if (System.ComponentModel.LicenseManager.UsageMode == System.ComponentModel.LicenseUsageMode.Designtime)
                return;

            Array lines = Enum.GetValues(typeof(LineCap));
            // Custom is the one LineCap value left out of the list.
            foreach (LineCap line in lines)
                if (line != LineCap.Custom)
                    base.Items.Add(line);

            if (base.Items.Count > 0)
                base.SelectedIndex = 0;
        }

        #region Public Overrides
        /// <summary>
        /// Moves to the new global palette: unsubscribes from the old one, retargets the redirect,
        /// rereads the colours and repaints.
        /// </summary>
        protected override void OnGlobalPaletteChanged(object sender, EventArgs e)
        {
            if (this._palette != null)
                this._palette.PalettePaint -= new EventHandler<PaletteLayoutEventArgs>(this.OnPalettePaint);

            this._palette = KryptonManager.CurrentGlobalPalette;
            this._paletteRedirect.Target = this._palette;

            InitColors();

            this.Invalidate();
        }

        #endregion

        private void OnPalettePaint(object sender, PaletteLayoutEventArgs e)
        {
            this.Invalidate();
        }
        /// <summary>
        /// Draws one item as a 9-pixel line through its vertical centre, with a flat start and the
        /// item's cap at the end. The end point stops nMargin * 3 = 12 pixels short of the item
        /// width, which leaves room for caps that reach past the line's end.
        /// </summary>
        private void OnDrawItem(object sender, DrawItemEventArgs e)
        {
            if (e.Index < 0) return;

            LineCap lineCap = (LineCap)base.Items[e.Index];

            Color gradientStart = this._gradientStartColor;
            Color gradientEnd = this._gradientEndColor;
            Color gradientMiddle = this._gradientMiddleColor;
            Color textColor = this._textColor;

            int nMargin = 4;

            // Only draw if the item is not being focused
            if ((e.State & DrawItemState.Focus) == 0)
            {
                // Paint with standard background color
                using (SolidBrush foreBrush = new SolidBrush(SystemColors.Window))
                    e.Graphics.FillRectangle(foreBrush, e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height);

                // Draw the BLACK strip
                using (Pen pen = new Pen(textColor, 9))
                {
                    pen.StartCap = System.Drawing.Drawing2D.LineCap.Flat;
                    pen.EndCap = lineCap;

                    e.Graphics.DrawLine(pen,
                        new Point(e.Bounds.X, e.Bounds.Y + e.Bounds.Height / 2),
                        new Point(e.Bounds.Width - nMargin * 3, e.Bounds.Y + e.Bounds.Height / 2));
                }
            }
            else
            {
                // Fill background with nice blended colors
                DrawBlendGradient(e.Graphics,
                                           e.Bounds,
                                           gradientStart,
                                           gradientEnd,
                                           gradientMiddle,
                                           90);
                // Draw the BLACK strip
                using (Pen pen = new Pen(textColor, 9))
                {
                    pen.StartCap = System.Drawing.Drawing2D.LineCap.Flat;
                    pen.EndCap = lineCap;

                    e.Graphics.DrawLine(pen,
                        new Point(e.Bounds.X, e.Bounds.Y + e.Bounds.Height / 2),
                        new Point(e.Bounds.Width - nMargin * 3, e.Bounds.Y + e.Bounds.Height / 2));
                }
            }
        }
        /// <summary>
        /// Same gradient as in BorderComboBox: light at the top, dark at the middle and MiddleColor
        /// at the bottom, painted over white.
        /// </summary>
        private void DrawBlendGradient(Graphics g,
                                               Rectangle rect,
                                               Color LightColor,
                                               Color DarkColor,
                                               Color MiddleColor,
                                               float Angle)
        {
            ColorBlend blend = new ColorBlend(4);
            blend.Positions[0] = 0f;
            blend.Colors[0] = LightColor;
            blend.Positions[1] = 0.5f;
            blend.Colors[1] = DarkColor;
            blend.Positions[2] = 0.5f;
            blend.Colors[2] = DarkColor;
            blend.Positions[3] = 1f;
            blend.Colors[3] = MiddleColor;

            using (LinearGradientBrush backBrush = new LinearGradientBrush(rect,
                                blend.Colors[0], blend.Colors[3], Angle))
            {
                backBrush.InterpolationColors = blend;

                g.FillRectangle(Brushes.White, rect);
                g.FillRectangle(backBrush, rect);
            }
        }
    }
}

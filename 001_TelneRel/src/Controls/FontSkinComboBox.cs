/*
 * A Krypton-styled combo box lists the installed font families and draws each row in its own font.
 * OnMeasureItem sizes each row and records the widest one in maxwid, and OnDropDown later reads
 * that to widen the open list. Colours come from the current global palette and are read again
 * when that palette changes, while palette paint events only trigger a redraw. ExampleVisible
 * switches rows to a name in Arial plus right-aligned sample text in the row's font, and
 * ImageVisible with an Image set indents rows and draws the image at their left edge.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;
using System.ComponentModel;
using System.Drawing.Drawing2D;

namespace TelneRel.Controls
{
    /// <summary>
    /// Krypton themed Utility Class of a ComboBox which uses Fonts instead of simple strings
    /// </summary>
    public class FontSkinComboBox : KryptonComboBox
    {
        /// <summary>
        /// Font of the row being drawn, replaced with a new 10-point font of the row's family on
        /// every draw.
        /// </summary>
        private Font nfont;
        /// <summary>
        /// Widest row width seen so far. It only grows and is read by OnDropDown; the local of the
        /// same name in OnDrawItem does not change it.
        /// </summary>
        private int maxwid;
        private IPalette _palette;                                      // Instance of palette
        private PaletteRedirect _paletteRedirect;
        /// <summary>
        /// The four colours are filled by InitColors and stay Color.Empty if no global palette
        /// exists.
        /// </summary>
        private Color _gradientStartColor;
        private Color _gradientEndColor;
        private Color _gradientMiddleColor;
        private Color _textColor;

        /// <summary>
        /// Sample text drawn right-aligned in each row's own font when both is true.
        /// </summary>
        private string samplestr;
        /// <summary>
        /// Backs ExampleVisible and switches both measuring and drawing to the two-text layout.
        /// </summary>
        private bool both;
        private bool imgVisible;
        private Image ttimg;
     
        /// <summary>
        /// Gets or sets the text to be displayed in the sample font
        /// </summary>
        public string ExampleText
        {
            get
            { return samplestr; }
            set
            { samplestr = value; }

        }

        /// <summary>
        /// Gets or Sets whether sample font will be displayed
        /// default=false
        /// </summary>
        public bool ExampleVisible
        {
            get
            { return both; }
            set
            { both = value; }
        }

        /// <summary>
        /// Gets or Sets whether an image is added to the right of the combobox
        /// default=false
        /// </summary>
        public bool ImageVisible
        {
            get
            { return imgVisible; }
            set
            {
                // No redraw is requested here, so the change shows only when rows are next
                // measured or drawn.
                imgVisible = value;
            }
        }

        /// <summary>
        /// Gets or Sets the image to be displayed to the right of the combobox if ImageVisible is true
        /// </summary>
        public Image Image
        {
            get
            { return ttimg; }
            set
            {
                ttimg = value;
            }

        }

        /// <summary>
        /// Handlers are hooked before AddItems so rows added there are measured and drawn by them;
        /// OwnerDrawVariable is what lets OnMeasureItem give each row its own height.
        /// </summary>
        public FontSkinComboBox()
        {
            // The system fonts are listed, each row measured and drawn in its own font by the
            // handlers below, in the global palette's colours.
            _palette = KryptonManager.CurrentGlobalPalette;
            // The redirect gets its Target only in OnGlobalPaletteChanged.
            _paletteRedirect = new PaletteRedirect();
            InitColors();
            DrawMode = DrawMode.OwnerDrawVariable;
            MeasureItem += OnMeasureItem;
            DrawItem += OnDrawItem;
            DropDown += OnDropDown;
            AddItems();
        }

        /// <summary>
        /// Each call adds a PalettePaint handler, so OnGlobalPaletteChanged removes the old
        /// palette's handler before calling this again, keeping one subscription.
        /// </summary>
        private void InitColors()
        {

            if (_palette != null)
            {
                _palette.PalettePaint += new EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);

                _gradientStartColor = _palette.GetBackColor2(PaletteBackStyle.GridBackgroundList, PaletteState.Tracking);
                _gradientMiddleColor = _palette.GetBackColor1(PaletteBackStyle.GridBackgroundList, PaletteState.CheckedNormal);
                _gradientEndColor = _palette.GetBackColor2(PaletteBackStyle.GridBackgroundList, PaletteState.CheckedNormal);
                _textColor = _palette.ColorTable.MenuItemText;
            }
        }

        /// <summary>
        /// GlobalPalette Change handler.
        /// </summary>
        protected override void OnGlobalPaletteChanged(object sender, EventArgs e)
        {
            // Do we need to unhook from old palette
            if (_palette != null)
                _palette.PalettePaint -= new EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);

            // Cache the new global palette
            _palette = KryptonManager.CurrentGlobalPalette;

            // Not using the locals, just pass through any specific overridden palette
            _paletteRedirect.Target = _palette;

            // Hooks the new palette and reads its colours before the redraw below.
            InitColors();

            // Redraw control to show changes
            Invalidate();
        }

        /// <summary>
        /// Any repaint request from the palette simply repaints the whole control.
        /// </summary>
        private void OnPalettePaint(object sender, PaletteLayoutEventArgs e)
        {
            Invalidate();
        }


        private void AddItems()
        {
            // At design time the list stays empty and no fonts are enumerated.
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;
            // Families without a Regular style are skipped because new Font(name, 10) asks for
            // Regular and would throw for them.
            foreach (System.Drawing.FontFamily family in System.Drawing.FontFamily.Families)
                if (family.IsStyleAvailable(FontStyle.Regular))
                    Items.Add(family.Name);
            // Selecting the first entry puts a font name in the box; with no fonts the selection
            // is left alone.
            if (Items.Count > 0)
                SelectedIndex = 0;
        }

        /// <summary>
        /// Negative indexes are ignored. Each row's height is its name's height in its own font at
        /// 10 points, capped at 20 pixels.
        /// </summary>
        private void OnMeasureItem(object sender, MeasureItemEventArgs e)
        {
            if (e.Index > -1)
            {
                Int32 itemWidth = 0;

                string str = (string)Items[e.Index].ToString();

                Graphics g = CreateGraphics();
                e.ItemHeight = (int)g.MeasureString(str, new Font(str, 10)).Height;
                itemWidth = (int)g.MeasureString(str, new Font(str, 10)).Width;
                if (both)
                {
                    // With the example shown, the height is the larger of the sample in the row's
                    // font and the name in Arial, and the widths add up: a 120-pixel sample and an
                    // 80-pixel name give 200.
                    int tmp = (int)g.MeasureString(samplestr, new Font(str, 10)).Height;
                    int tmp1 = (int)g.MeasureString(Items[e.Index].ToString(), new Font("Arial", 10)).Height;

                    int tmpwid = (int)g.MeasureString(samplestr, new Font(str, 10)).Width;
                    int tmpwid1 = (int)g.MeasureString(Items[e.Index].ToString(), new Font("Arial", 10)).Width;

                    if (tmp > tmp1) tmp1 = tmp;
                    e.ItemHeight = tmp1;
                    itemWidth = tmpwid + tmpwid1;
                }

                // The image is counted twice because drawing indents the text by twice the image
                // width.
                if (imgVisible && ttimg != null) itemWidth += ttimg.Width * 2;

                if (itemWidth > maxwid)
                    maxwid = itemWidth;
                // Large fonts are clipped to 20 pixels so rows keep a uniform maximum height.
                if (e.ItemHeight > 20)
                    e.ItemHeight = 20;
            }
        }



        /// <summary>
        /// The Focus bit picks the background: plain window colour when it is clear, the palette
        /// gradient when it is set. Text is then drawn with the palette's menu text colour.
        /// </summary>
        private void OnDrawItem(object sender, DrawItemEventArgs e)
        {
            if (e.Index > -1)
            {
                string str = (string)Items[e.Index].ToString();
                nfont = new Font(str, 10);

                int shift = 0;
                // The background starts one image width in and the text two widths in; a 16-pixel
                // image puts the fill at X+16 and the text at X+32.
                if (imgVisible && ttimg != null) shift = ttimg.Width;

                Color StartColor = _gradientStartColor;
                Color EndColor = _gradientEndColor;
                Color MiddleColor = _gradientMiddleColor;
                Color textcolor = _textColor;
                
                
                if (both)
                {
                    int maxwid = 0;
                    using (Font nfont2 = new Font("Arial", 10))
                    {
                        using (Graphics gr = CreateGraphics())
                        {

                            maxwid = (int)gr.MeasureString(str, nfont2).Width;

                        }
                        if ((e.State & DrawItemState.Focus) == 0)
                        {

                            using (SolidBrush fillBrush = new SolidBrush(SystemColors.Window))
                            {
                                e.Graphics.FillRectangle(fillBrush, e.Bounds.X + shift, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height);
                            }


                            using (SolidBrush brush = new SolidBrush(textcolor))
                            {
                                // The family name goes on the left in Arial so it stays readable
                                // even for symbol fonts, while the sample goes to the right edge
                                // of the full row in the row's font.
                                e.Graphics.DrawString(str, nfont2, brush, e.Bounds.X + shift * 2, (int)e.Bounds.Y);
                            }

                            using (SolidBrush brush = new SolidBrush(textcolor))
                            {
                                using (StringFormat sf = new StringFormat())
                                {
                                    sf.Alignment = StringAlignment.Far;


                                    e.Graphics.DrawString(samplestr, nfont, brush, e.Bounds, sf);
                                }
                            }
                        }

                        else
                        {
                            // The focused row gets the blended gradient across its full bounds,
                            // image area included.
                            DrawBlendGradient(e.Graphics, e.Bounds, StartColor, EndColor, MiddleColor, 90);

                            using (SolidBrush brush = new SolidBrush(textcolor))
                            {
                                e.Graphics.DrawString(str, nfont2, brush, e.Bounds.X + shift * 2, (int)e.Bounds.Y);
                            }

                            using (SolidBrush brush = new SolidBrush(textcolor))
                            {
                                using (StringFormat sf = new StringFormat())
                                {
                                    sf.Alignment = StringAlignment.Far;


                                    e.Graphics.DrawString(samplestr, nfont, brush, e.Bounds, sf);
                                }
                            }
                        }
                    }
                }
                else
                {
                    if ((e.State & DrawItemState.Focus) == 0)
                    {

                        using (SolidBrush fillBrush = new SolidBrush(SystemColors.Window))
                        {
                            e.Graphics.FillRectangle(fillBrush, e.Bounds.X + shift, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height);
                        }

                        // Draw item text
                        using (SolidBrush brush = new SolidBrush(textcolor))
                        {
                            // Without the example, the name itself is written in its own font.
                            e.Graphics.DrawString((string)str, nfont, brush, e.Bounds.X + shift * 2, (int)e.Bounds.Y);
                        }
                    }

                    else
                    {
                        DrawBlendGradient(e.Graphics, e.Bounds, StartColor, EndColor, MiddleColor, 90);
                        using (SolidBrush brush = new SolidBrush(textcolor))
                        {
                            e.Graphics.DrawString((string)str, nfont, brush, e.Bounds.X + shift * 2, (int)e.Bounds.Y);
                        }
                    }
                }



                // The image is drawn last so it sits on top of the background at the row's left
                // edge.
                if (imgVisible && ttimg != null)
                    e.Graphics.DrawImage(ttimg, new Point(e.Bounds.X, e.Bounds.Y));

            }

        }

        /// <summary>
        /// The list width is the widest measured row plus 30 when ImageVisible is set, so maxwid
        /// 200 gives 230. Rows not yet measured do not count.
        /// </summary>
        private void OnDropDown(object sender, EventArgs e)
        {
            int shift = 0;
            if (imgVisible)
                shift = 30;
            DropDownWidth = maxwid + shift;
        }


        /// <summary>
        /// The four stops run Light at 0, Dark at 0.5 twice, and Middle at 1. The top half fades
        /// from light to dark and the bottom half from dark to middle, vertically because Angle is
        /// 90.
        /// </summary>
        private void DrawBlendGradient(Graphics g, Rectangle rect, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            ColorBlend cb = new ColorBlend(4);
            cb.Positions[0] = 0;
            cb.Colors[0] = LightColor;

            cb.Positions[1] = (.5f);
            cb.Colors[1] = DarkColor;

            cb.Positions[2] = (.5f);
            cb.Colors[2] = DarkColor;

            cb.Positions[3] = (1);
            cb.Colors[3] = MiddleColor;

            // The two constructor colours are replaced by InterpolationColors on the next line.
            using (LinearGradientBrush lgb = new LinearGradientBrush(rect, cb.Colors[0], cb.Colors[3], Angle))
            {
                lgb.InterpolationColors = cb;
                // White goes down first so that partly transparent palette colours blend over
                // white rather than over the old row contents.
                g.FillRectangle(Brushes.White, rect);
                g.FillRectangle(lgb, rect);
            }


        }

    }
}

/*
 * Offers a drop-down list of integers from Minimum up to, but not including, Maximum in steps of
 * Step, and draws each item as a horizontal line whose pen width is the item's value. Any change
 * to the three bounds rebuilds the list through FillItems. Colours come from the current global
 * Krypton palette and are refreshed on palette change. The control also repaints whenever the
 * palette raises PalettePaint.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using ComponentFactory.Krypton.Toolkit;
using System.ComponentModel;

namespace TelneRel.Controls
{
    public class OutlineComboBox : KryptonComboBox
    {
        private IPalette _palette;
        private PaletteRedirect _paletteRedirect;
        private Color _gradientStartColor;
        private Color _gradientEndColor;
        private Color _gradientMiddleColor;
        private Color _textColor;
        private int _minimum;
        private bool both;
        private int _maximum;
        private int _step;
		/// <summary>
		/// Clamped so it never exceeds Maximum; each assignment clears and rebuilds the items and
		/// reselects the first.
		/// </summary>
		public int Minimum
        {
            get
            {
                return _minimum;
            }
            set
            {
                if (value > _maximum)
                    value = _maximum;

                _minimum = value;
                FillItems();
            }
        }

        /// <summary>
        /// Clamped so it is never below Minimum; when the two are equal, FillItems adds no items.
        /// </summary>
        public int Maximum
        {
            get
            {
                return _maximum;
            }
            set
            {
                if (value < _minimum)
                    value = _minimum;

                _maximum = value;
                FillItems();
            }
        }

        /// <summary>
        /// Not checked: a Step of zero never advances the loop in FillItems, so Step must be
        /// positive.
        /// </summary>
        public int Step
        {
            get
            {
                return _step;
            }
            set
            {
                _step = value;
                FillItems();
            }
        }

        public OutlineComboBox()
        {
            // The outline widths 1 to 19 are listed and drawn by OnDrawItem, in the global
            // palette's colours.
            _minimum = 1;
            // The fields are set directly rather than through the properties. The Minimum setter
            // clamps against _maximum, which is still 0 here, so it would turn a Minimum of 1 into
            // 0.
            _maximum = 20;
            _step = 1;
            _palette = KryptonManager.CurrentGlobalPalette;
            _paletteRedirect = new PaletteRedirect();
            InitColors();
            DrawMode = DrawMode.OwnerDrawFixed;
            DrawItem += OnDrawItem;
            FillItems();
        }

        /// <summary>
        /// Each call adds OnPalettePaint to the palette's PalettePaint event;
        /// OnGlobalPaletteChanged removes it from the old palette before calling here for the new
        /// one.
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
        /// At design time the list is left empty. Example: Minimum 1, Maximum 20 and Step 5 add 1,
        /// 6, 11 and 16, and select 1.
        /// </summary>
        private void FillItems()
        {
            this.Items.Clear();

            if (System.ComponentModel.LicenseManager.UsageMode == System.ComponentModel.LicenseUsageMode.Designtime)
                return;

            for (int i = _minimum; i < _maximum; i += _step)
                this.Items.Add(i);

            if (this.Items.Count > 0)
                this.SelectedIndex = 0;


        
        }





        protected override void OnGlobalPaletteChanged(object sender, EventArgs e)
        {

            if (_palette != null)
                _palette.PalettePaint -= new EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);

            _palette = KryptonManager.CurrentGlobalPalette;
            _paletteRedirect.Target = _palette;

            InitColors();

            Invalidate();
        }

        private void OnPalettePaint(object sender, PaletteLayoutEventArgs e)
        {
            Invalidate();
        }

        /// <summary>
        /// Items are parsed back from their text, so an item that is not an integer draws nothing.
        /// Unfocused rows get a window-coloured background and the focused row the palette
        /// gradient. Both draw a vertically centred line of value pixels for any value above 0.
        /// </summary>
        private void OnDrawItem(object sender, DrawItemEventArgs e)
        {
            if (e.Index < 0) return;
            int value = 0;

            string val = Items[e.Index].ToString();


            if (string.IsNullOrEmpty(val))
                value = 0;

            if (!int.TryParse(val, out value)) return;

            Color backStartGradientColor = _gradientStartColor;
            Color backEndGradientColor = _gradientEndColor;
            Color backMidGradientColor = _gradientMiddleColor;
            Color textColor = _textColor;
            // Horizontal inset of the line from the item edges, in pixels.
            int LINE_WIDTH = 4;


            if ((e.State & DrawItemState.Focus) == 0)
            {
                using (SolidBrush bkBrush = new SolidBrush(SystemColors.Window))
                {
                    e.Graphics.FillRectangle(bkBrush, e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height);
                }

                if (value > 0)
                {
                    using (Pen pen = new Pen(textColor, value))
                    {
                        e.Graphics.DrawLine(pen,
                                            new Point(e.Bounds.X + LINE_WIDTH, e.Bounds.Y + e.Bounds.Height / 2),
                                            new Point(e.Bounds.Width - LINE_WIDTH, e.Bounds.Y + e.Bounds.Height / 2)
                                           );
                    }
                }
            }
            else
            {
                DrawBlendGradient(e.Graphics, e.Bounds, backStartGradientColor, backEndGradientColor, backMidGradientColor, 90f);

                if (value > 0)
                {
                    using (Pen pen = new Pen(textColor, value))
                    {
                        e.Graphics.DrawLine(pen,
                                            new Point(e.Bounds.X + LINE_WIDTH, e.Bounds.Y + e.Bounds.Height / 2),
                                            new Point(e.Bounds.Width - LINE_WIDTH, e.Bounds.Y + e.Bounds.Height / 2)
                                           );
                    }
                }
            }


        }


        /// <summary>
        /// Four stops, two of them at 0.5, give a gradient that runs from LightColor down to
        /// DarkColor at mid-height and then on to MiddleColor at the bottom. The white fill first
        /// sits under any transparency in the palette colours.
        /// </summary>
        private void DrawBlendGradient(Graphics g, Rectangle rect, Color LightColor, Color DarkColor, Color MiddleColor, float Angle)
        {
            ColorBlend colorblend = new ColorBlend(4);

            colorblend.Positions[0] = 0.0f;
            colorblend.Colors[0] = LightColor;


            colorblend.Positions[1] = 0.5f;
            colorblend.Colors[1] = DarkColor;

            colorblend.Positions[2] = 0.5f;
            colorblend.Colors[2] = DarkColor;


            colorblend.Positions[3] = 1f;
            colorblend.Colors[3] = MiddleColor;



            //draw fill
            using (LinearGradientBrush fillBrush = new LinearGradientBrush(rect,
                                                                           colorblend.Colors[0],
                                                                           colorblend.Colors[3],
                                                                           Angle))
            {
                fillBrush.InterpolationColors = colorblend;
                g.FillRectangle(Brushes.White, rect);
                g.FillRectangle(fillBrush, rect);
            }

        }      










    }
}

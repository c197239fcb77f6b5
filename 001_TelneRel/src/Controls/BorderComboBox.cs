/*
 * Provides a combo box for picking a border. Its list holds integer widths, each drawn as a
 * horizontal line of that thickness, and a button at the right opens a Krypton context menu of
 * colour columns. Picking a colour from the columns, the no-colour item or the colour dialog goes
 * through BorderColor, which redraws the button swatch, may add the colour to the recent list and
 * raises BorderColorChanged. The menu is brought up to date from the visibility flags and the
 * recent list each time it opens. Column events are hooked when it opens and unhooked when it
 * closes, and colours come from the global Krypton palette and are reread when it changes.
 */
using TelneRel.Functions.Drawing;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using ComponentFactory.Krypton.Navigator;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    public partial class BorderComboBox : KryptonComboBox
    {
        #region STANDARD VARIABLES
        /// <summary>
        /// Upper bound on the recent list; UpdateRecentColors trims anything past this count,
        /// dropping the oldest entries at the end.
        /// </summary>
        private int MaxRecentColors = 10;
        /// <summary>
        /// Gate for UpdateRecentColors: while this is false, new border colours are not added to
        /// the recent list.
        /// </summary>
        private bool AutoRecentColors = false;
        /// <summary>
        /// Section flags read by UpdateContextMenu on every opening to show or hide the theme,
        /// standard, recent, no-colour and more-colours parts of the menu.
        /// </summary>
        private bool VisibleThemes;
        private bool VisibleStandard;
        private bool VisibleRecent;
        private bool VisibleNoColor;
        private bool VisibleMoreColors;
        /// <summary>
        /// Colour schemes copied into the theme and standard columns by UpdateContextMenu.
        /// </summary>
        private ColorScheme SchemeThemes;
        private ColorScheme SchemeStandard;
        /// <summary>
        /// Recent colours, newest first; UpdateRecentColors never inserts a duplicate or
        /// Color.Empty.
        /// </summary>
        private List<Color> _recentColors;
        #endregion

        private ButtonSpecAny cmdColor;
        /// <summary>
        /// Swatch bitmap currently shown on cmdColor; FillImage replaces it and DisposeImage
        /// releases it.
        /// </summary>
        private Image imgColor;
        private Image noColor;
        /// <summary>
        /// Palette the gradient and text colours are read from, and whose PalettePaint event
        /// triggers a repaint.
        /// </summary>
        private IPalette _palette;
        private PaletteRedirect _paletteRedirect;
        /// <summary>
        /// Colours for the focused item's background gradient and for every width line; set by
        /// InitColors and left as Color.Empty when there is no palette.
        /// </summary>
        private Color _gradientStartColor;
        private Color _gradientEndColor;
        private Color _gradientMiddleColor;
        private Color _textColor;
        /// <summary>
        /// Single menu instance whose items are the fields below, added in a fixed order that
        /// DecideOnVisible relies on when it looks for visible items ahead of a target.
        /// </summary>
        private KryptonContextMenu _kryptonContextMenu;
        private KryptonContextMenuSeparator _separatorTheme;
        private KryptonContextMenuSeparator _separatorStandard;
        private KryptonContextMenuSeparator _separatorRecent;
        private KryptonContextMenuHeading _headingTheme;
        private KryptonContextMenuHeading _headingStandard;
        private KryptonContextMenuHeading _headingRecent;
        private KryptonContextMenuColorColumns _colorsTheme;
        private KryptonContextMenuColorColumns _colorsStandard;
        private KryptonContextMenuColorColumns _colorsRecent;
        private KryptonContextMenuSeparator _separatorNoColor;
        private KryptonContextMenuItems _itemsNoColor;
        private KryptonContextMenuItem _itemNoColor;
        private KryptonContextMenuSeparator _separatorMoreColors;
        private KryptonContextMenuItems _itemsMoreColors;
        private KryptonContextMenuItem _itemMoreColors;
        /// <summary>
        /// Bounds of the width list: FillItems adds Minimum up to, but not including, Maximum.
        /// </summary>
        private int _minimum = 1;
        private int _maximum = 20;
        /// <summary>
        /// Multiplier between an item's position-derived value and SelectedWidth.
        /// </summary>
        private int _factor = 1;
        /// <summary>
        /// Starts as Color.Empty, so the no-colour item is checked until a colour is chosen.
        /// </summary>
        private Color _borderColor;

        public event EventHandler BorderColorChanged;

        public int Minimum
        {
            get { return _minimum; }
            set
            {
                // Clamping keeps Minimum no greater than Maximum; when the two are equal FillItems
                // adds no items.
                if (value > _maximum)
                    value = _maximum;
                _minimum = value;
                // Rebuilding the list resets the selection to the first item, so a width chosen
                // earlier is not kept.
                FillItems();
            }
        }

        public int Maximum
        {
            get { return _maximum; }
            set
            {
                if (value < _minimum)
                    value = _minimum;
                _maximum = value;
                // As with Minimum, the list is rebuilt and the first item selected.
                FillItems();
            }
        }

        public int Factor
        {
            get { return _factor; }
            // Changing Factor does not rebuild the list; it only changes what SelectedWidth reads
            // and how its setter maps a width back to an item. That setter divides by Factor, so
            // it expects a non-zero value.
            set { _factor = value; }
        }

        public Color BorderColor 
        {
            get { return _borderColor; }
            set {
                // Returning early on an equal colour avoids redrawing the swatch, touching the
                // recent list and raising BorderColorChanged when nothing changed.
                if (_borderColor == value)
                    return;
                _borderColor = value;
                FillImage();
                this.UpdateRecentColors(value);
                if (this.BorderColorChanged != null)
                    this.BorderColorChanged(this, EventArgs.Empty);
            }
        }

        public int SelectedWidth
        {
            get
            {
                // The width comes from the index offset by Minimum, not from the item's text. With
                // Minimum 1 and Factor 2, index 0 reads 1 and gives 2.
                return (base.SelectedIndex + _minimum) * _factor;
            }
            set
            {
                // Integer division truncates toward zero, so with Factor 2 a width of 5 selects
                // the item reading 2. Out-of-range results are clamped to the first or last item; with no
                // items this still sets SelectedIndex to -1, which a ComboBox accepts.
                int index = (value) / this.Factor - _minimum;

                if (index < 0)
                    base.SelectedIndex = 0;
                else if (index >= base.Items.Count)
                    base.SelectedIndex = base.Items.Count - 1;
                else
                    base.SelectedIndex = index;
            }
        }

        /// <summary>
        /// Runs when the colour button is pressed. If the menu was not shown because it was
        /// cancelled, replaced by null or had nothing to display, DropDownClosed is raised at once,
        /// so the DropDown raised inside ShowDropDown still gets its matching close.
        /// </summary>
        private void cmdColor_Click(object sender, EventArgs e)
        {
            bool showing = ShowDropDown();

            if (!showing)
                ContextMenuClosed();
        }

        /// <summary>
        /// Refreshes the menu, lets DropDown handlers cancel or replace it, shows it next to the
        /// control and returns whether it was shown. When it is shown, the close is reported later
        /// through OnKryptonContextMenuClosed.
        /// </summary>
        private bool ShowDropDown()
        {
            // Assume failed to show the context menu
            bool showing = false;

            // Runs first so visibility, texts, schemes and recent colours match the current state
            // before DropDown handlers see the menu.
            UpdateContextMenu();

            if (_kryptonContextMenu != null)
            {
                // The menu follows this control's palette: a built-in mode is copied as a mode,
                // while a custom palette is passed as the palette object.
                if (PaletteMode != PaletteMode.Custom)
                    _kryptonContextMenu.PaletteMode = PaletteMode;
                else
                    _kryptonContextMenu.Palette = Palette;
            }

            // Defaults to opening above the control, aligned to its left edge; DropDown handlers
            // may change the menu or its position through these arguments.
            ContextPositionMenuArgs contextPosMenuArgs = new ContextPositionMenuArgs(null, _kryptonContextMenu, KryptonContextMenuPositionH.Left, KryptonContextMenuPositionV.Above);
            OnDropDown(contextPosMenuArgs);

            // Only if event does not want to cancel
            if (!contextPosMenuArgs.Cancel)
            {
                // Access the potentially updated menu to display
                if (contextPosMenuArgs.KryptonContextMenu != null)
                {
                    // Ensure the context menu has strings to display
                    if (CommonHelper.ValidKryptonContextMenu(contextPosMenuArgs.KryptonContextMenu))
                    {
                        // Find the screen rectangle that context menu tracking should avoid interfering with
                        Rectangle excludeRect = RectangleToScreen(ClientRectangle);

                        // Depending on orientation we need to modify the exclude rectangle
                        switch (contextPosMenuArgs.PositionV)
                        {
                            // The excluded area is moved or grown by one pixel on the side the
                            // menu opens from; with the default Above, the rectangle moves up one
                            // pixel.
                            case KryptonContextMenuPositionV.Above:
                                excludeRect.Y -= 1;
                                break;
                            case KryptonContextMenuPositionV.Below:
                                excludeRect.Height += 1;
                                break;
                        }

                        // Depending on orientation we need to modify the exclude rectangle
                        switch (contextPosMenuArgs.PositionH)
                        {
                            case KryptonContextMenuPositionH.Before:
                                excludeRect.X -= 1;
                                break;
                            case KryptonContextMenuPositionH.After:
                                excludeRect.Width += 1;
                                break;
                        }


                        // Yes, we succeeded in showing the context menu
                        showing = true;
                        // Each separator is shown only when its section is visible and some action
                        // item above it is visible too; see DecideOnVisible.
                        DecideOnVisible(_separatorTheme, _colorsTheme);
                        DecideOnVisible(_separatorStandard, _colorsStandard);
                        DecideOnVisible(_separatorRecent, _colorsRecent);
                        DecideOnVisible(_separatorNoColor, _itemsNoColor);
                        DecideOnVisible(_separatorMoreColors, _itemsMoreColors);

                        // Column handlers are added on each opening and removed in
                        // OnKryptonContextMenuClosed, so every opening is paired with one
                        // unhooking.
                        HookContextMenuEvents(_kryptonContextMenu.Items, true);
                        // The Closed handler removes itself, so repeated openings do not stack it.
                        contextPosMenuArgs.KryptonContextMenu.Closed += new ToolStripDropDownClosedEventHandler(OnKryptonContextMenuClosed);
                        contextPosMenuArgs.KryptonContextMenu.Show(this, excludeRect, contextPosMenuArgs.PositionH, contextPosMenuArgs.PositionV);
                    }
                }
            }

            return showing;
        }

        public BorderComboBox()
        {
            // The list holds the border widths, each drawn as a line of that width; the button at
            // the right end opens the colour menu: theme and standard colours, the recent ones,
            // no colour and more colours.
            _recentColors = new List<Color>();
            // All sections start visible, but the recent section still stays hidden until the list
            // has an entry.
            VisibleThemes = VisibleStandard = VisibleRecent = VisibleNoColor = VisibleMoreColors = true;
            SchemeThemes = ColorScheme.OfficeThemes;
            SchemeStandard = ColorScheme.OfficeStandard;
            // Colours are taken from the global palette at construction; OnGlobalPaletteChanged
            // swaps it later.
            _palette = KryptonManager.CurrentGlobalPalette;
            _paletteRedirect = new PaletteRedirect();
            InitColors();

            _separatorTheme = new KryptonContextMenuSeparator();
            _headingTheme = new KryptonContextMenuHeading();
            _colorsTheme = new KryptonContextMenuColorColumns();
            _separatorStandard = new KryptonContextMenuSeparator();
            _headingStandard = new KryptonContextMenuHeading();
            _colorsStandard = new KryptonContextMenuColorColumns();
            _separatorRecent = new KryptonContextMenuSeparator();
            _headingRecent = new KryptonContextMenuHeading();
            _colorsRecent = new KryptonContextMenuColorColumns();
            _separatorNoColor = new KryptonContextMenuSeparator();
            _itemNoColor = new KryptonContextMenuItem();
            _itemNoColor.Click += OnClickNoColor;
            _itemsNoColor = new KryptonContextMenuItems();
            _itemsNoColor.Items.Add(_itemNoColor);
            _separatorMoreColors = new KryptonContextMenuSeparator();
            _itemMoreColors = new KryptonContextMenuItem();
            _itemMoreColors.Click += OnClickMoreColors;
            _itemsMoreColors = new KryptonContextMenuItems();
            _itemsMoreColors.Items.Add(_itemMoreColors);
            _kryptonContextMenu = new KryptonContextMenu();
            // The order matters to DecideOnVisible. Because the theme separator is first and only
            // a heading lies between it and the theme column, that separator always ends up
            // hidden.
            foreach (KryptonContextMenuItemBase item in new KryptonContextMenuItemBase[] {
                _separatorTheme, _headingTheme, _colorsTheme, _separatorStandard, _headingStandard, _colorsStandard,
                _separatorRecent, _headingRecent, _colorsRecent, _separatorNoColor, _itemsNoColor, _separatorMoreColors, _itemsMoreColors })
                _kryptonContextMenu.Items.Add(item);

            cmdColor = new ButtonSpecAny();
            cmdColor.Click += cmdColor_Click;
            // Adding the button to ButtonSpecs places it inside the combo box, and its Click opens
            // the colour menu.
            ButtonSpecs.Add(cmdColor);
            // Owner drawing lets OnDrawItem draw each width as a line instead of its number.
            DrawMode = DrawMode.OwnerDrawFixed;
            DrawItem += OnDrawItem;
            // The list and swatch are filled last, after cmdColor exists, because FillImage
            // returns early without it.
            FillItems();
            FillImage();
        }

        /// <summary>
        /// Walks the menu's top-level items and, for each colour column, sets its selection to the
        /// current border colour and adds or removes the tracking and selection handlers. Removing
        /// with a new delegate works because delegates to the same method on the same object
        /// compare equal. Items of any other kind are ignored.
        /// </summary>
        private void HookContextMenuEvents(KryptonContextMenuCollection collection, bool hook)
        {
            foreach (KryptonContextMenuItemBase i in collection)
            {
                if (i is KryptonContextMenuColorColumns)
                {
                    KryptonContextMenuColorColumns temp = (KryptonContextMenuColorColumns)i;

                    temp.SelectedColor = _borderColor;

                    if (hook)
                    {
                        temp.TrackingColor += new EventHandler<ColorEventArgs>(OnColumnsTrackingColor);
                        temp.SelectedColorChanged += new EventHandler<ColorEventArgs>(OnColumnsSelectedColorChanged);
                    }
                    else
                    {
                        temp.TrackingColor -= new EventHandler<ColorEventArgs>(OnColumnsTrackingColor);
                        temp.SelectedColorChanged -= new EventHandler<ColorEventArgs>(OnColumnsSelectedColorChanged);
                    }
                }
            }
        }

        /// <summary>
        /// Adds a colour to the front of the recent list when AutoRecentColors is on, skipping
        /// colours already in a visible theme or standard column, Color.Empty and colours already
        /// listed. Example: with MaxRecentColors 10 and 10 entries, a new colour makes 11, and
        /// RemoveRange(10, 1) drops the oldest.
        /// </summary>
        private void UpdateRecentColors(Color color)
        {
            if (!this.AutoRecentColors)
                return;

            // Do nothing if the color is already in a preset color list
            foreach (KryptonContextMenuItemBase i in _kryptonContextMenu.Items)
            {
                if (i is KryptonContextMenuColorColumns)
                {
                    // The recent column is skipped here; membership in the recent list is checked
                    // against the stored list below.
                    if (i == this._colorsRecent) continue;

                    KryptonContextMenuColorColumns colors = (KryptonContextMenuColorColumns)i;
                    // Hidden sections do not count, so a colour that appears only in a hidden
                    // theme or standard column can still become recent.
                    if (i == this._colorsTheme && !this.VisibleThemes)
                        continue;
                    else if (i == this._colorsStandard && !this.VisibleStandard)
                        continue;
                    if (colors.ContainsColor(color)) return;
                }
            }

            // Do nothing if the color is empty
            if (color.Equals(Color.Empty))
                return;

            // Check the color is not already in the stored list
            bool duplicate = false;
            foreach (Color c in this._recentColors)
                if (c.Equals(color))
                {
                    duplicate = true;
                    break;
                }

            if (!duplicate)
            {
                // Add new color into list at begining
                this._recentColors.Insert(0, color);

                // Do we need to remove the end color?
                if (_recentColors.Count > this.MaxRecentColors)
                    _recentColors.RemoveRange(this.MaxRecentColors, _recentColors.Count - this.MaxRecentColors);
            }
        }


        /// <summary>
        /// Hovered colours are not acted on; only SelectedColorChanged changes the border colour.
        /// </summary>
        private void OnColumnsTrackingColor(object sender, ColorEventArgs e)
        {
        }

        /// <summary>
        /// Brings the menu in line with the flags, the translated texts, the colour schemes and the
        /// recent list before every opening. Separator visibility set here is overridden afterwards
        /// by DecideOnVisible in ShowDropDown.
        /// </summary>
        private void UpdateContextMenu()
        {
            KryptonContextMenuSeparator sepIt = _separatorTheme;
            KryptonContextMenuHeading headingIt = _headingTheme;
            bool visible;
            sepIt.Visible = headingIt.Visible = _colorsTheme.Visible = visible = this.VisibleThemes;

            sepIt = _separatorStandard;
            headingIt = _headingStandard;
            headingIt.Visible = sepIt.Visible = _colorsStandard.Visible = visible = this.VisibleStandard;

            sepIt = _separatorRecent;
            // The recent heading, separator and column are shown only when the section is enabled
            // and the list is not empty.
            sepIt.Visible = visible = _headingRecent.Visible = visible = _colorsRecent.Visible =
                (this.VisibleRecent && _recentColors.Count > 0);

            _itemsNoColor.Visible = this.VisibleNoColor;
            _itemsMoreColors.Visible = this.VisibleMoreColors;

            // Ensure the context menu interface is in sync with the current colour scheme etc.
            _headingTheme.Text = Translator.Instance.T("Theme");
            _headingStandard.Text = Translator.Instance.T("Standard");
            _headingRecent.Text = Translator.Instance.T("Recents");
            _itemNoColor.Text = Translator.Instance.T("NoColor");
            _itemMoreColors.Text = Translator.Instance.T("More");
            this._colorsTheme.ColorScheme = this.SchemeThemes;
            this._colorsStandard.ColorScheme = this.SchemeStandard;

            if (this._recentColors.Count == 0)
                this._colorsRecent.SetCustomColors(null);
            else
            {
                // Create a double dimension array with all the recent colors, with 1 color per row
                Color[][] arrays = new Color[this._recentColors.Count][];
                for (int i = 0; i < this._recentColors.Count; i++)
                    arrays[i] = new Color[] { this._recentColors[i] };

                this._colorsRecent.SetCustomColors(arrays);
            }

            // The no-colour item shows a check only while the border colour is Color.Empty.
            _itemNoColor.Checked = this._borderColor.Equals(Color.Empty);
        }

        /// <summary>
        /// Detaches itself from the menu, raises DropDownClosed, then unhooks the column handlers
        /// that ShowDropDown added.
        /// </summary>
        private void OnKryptonContextMenuClosed(object sender, EventArgs e)
        {
            KryptonContextMenu menu = (KryptonContextMenu)sender;
            menu.Closed -= new ToolStripDropDownClosedEventHandler(OnKryptonContextMenuClosed);

            // Pass on to public notification via event
            ContextMenuClosed();

            HookContextMenuEvents(_kryptonContextMenu.Items, false);
        }

        private void ContextMenuClosed()
        {
            OnDropDownClosed(EventArgs.Empty);
        }

        /// <summary>
        /// Sets the first argument, normally a separator, visible only when target is visible and
        /// some item before target in the menu, other than a separator or heading, is visible.
        /// Example: with themes hidden and standard shown, nothing before _colorsStandard counts,
        /// so no separator appears above the standard section.
        /// </summary>
        private void DecideOnVisible(KryptonContextMenuItemBase visible,
                                     KryptonContextMenuItemBase target)
        {
            bool anyVisible = false;

            // Need to check target is visible so we find any visible items before the target
            if (target.Visible)
            {
                // Find any visible items (excluding separators and headers) prior to the target
                foreach (KryptonContextMenuItemBase i in _kryptonContextMenu.Items)
                {
                    // Found the target?
                    if (i == target)
                        break;
                    // Skip separators and headers, we are interested in action items
                    else if (!(i is KryptonContextMenuSeparator) &&
                             !(i is KryptonContextMenuHeading))
                    {
                        if (i.Visible)
                        {
                            anyVisible = true;
                            break;
                        }
                    }
                }
            }

            // We only need a seperator if there was some visible items before the target
            visible.Visible = anyVisible;
        }


        /// <summary>
        /// Replaces the button swatch with a 14-pixel rectangle in the border colour. It returns
        /// without a new image before cmdColor exists or after disposal, and errors from creating
        /// the bitmap are swallowed.
        /// </summary>
        private void FillImage()
        {
            DisposeImage();

            if (this.cmdColor == null)
                return;
            if (this.IsDisposed)
                return;

            try
            {
                imgColor = LibDrawing.CreateRectangleBitmapFromColor(this._borderColor, 14);
                cmdColor.Image = imgColor;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Disposes the current swatch and clears the field in finally, so a later call finds null
        /// and does not dispose it again.
        /// </summary>
        private void DisposeImage()
        {
            if (imgColor == null)
                return;

            try
            {
                if (imgColor != null)
                    imgColor.Dispose();
            }
            catch { }
            finally
            {
                imgColor = null;
            }
        }

        /// <summary>
        /// Subscribes to PalettePaint and reads the gradient and text colours used by OnDrawItem.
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

        /// <summary>
        /// Rebuilds the list as integers from Minimum up to Maximum minus one, so Minimum 1 and
        /// Maximum 20 give 19 items, 1 to 19. In the designer the list is left empty, and the first
        /// item is selected when any exist.
        /// </summary>
        private void FillItems()
        {
            base.Items.Clear();

            if (System.ComponentModel.LicenseManager.UsageMode == System.ComponentModel.LicenseUsageMode.Designtime)
                return;

            for (int i = this._minimum; i < this._maximum; i++)
                base.Items.Add(i);

            if (base.Items.Count > 0)
                base.SelectedIndex = 0;
        }

        #region Columns Events

        /// <summary>
        /// Goes through the BorderColor setter, so the swatch, the recent list and
        /// BorderColorChanged all follow.
        /// </summary>
        private void OnColumnsSelectedColorChanged(object sender, ColorEventArgs e)
        {
            this.BorderColor = e.Color; 
        }

        private void OnClickNoColor(object sender, EventArgs e)
        {
            this.BorderColor = Color.White;
        }

        /// <summary>
        /// Opens the full colour dialog seeded with the current colour; only an OK result changes
        /// BorderColor.
        /// </summary>
        private void OnClickMoreColors(object sender, EventArgs e)
        {
            CancelEventArgs ce = new CancelEventArgs();
            if (!ce.Cancel)
            {
                ColorDialog cd = new ColorDialog();
                cd.Color = this.BorderColor;
                cd.FullOpen = true;

                if (cd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    this.BorderColor = cd.Color;
            }
        }

        #endregion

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

        /// <summary>
        /// Any repaint request from the palette repaints the whole control.
        /// </summary>
        private void OnPalettePaint(object sender, PaletteLayoutEventArgs e)
        {
            this.Invalidate();
        }
        /// <summary>
        /// Draws one list item by parsing the item's text and using it as the pen width of a
        /// horizontal line through the item's vertical centre, so item 5 draws a 5-pixel line.
        /// Unfocused items get a window-colour background and the focused item gets the palette
        /// gradient; a width of zero or less draws the background only.
        /// </summary>
        private void OnDrawItem(object sender, DrawItemEventArgs e)
        {
            if (e.Index < 0) return;

            int border = 0;
            string numb = base.Items[e.Index].ToString();
            if (String.IsNullOrEmpty(numb))
                border = 0;
            // Items whose text fails the numeric test are left undrawn.
            if (!TelneRel.Extensions.StringExtension.IsNumeric(numb))
                return;
            border = Convert.ToInt32(numb);

            Color gradientStart = this._gradientStartColor;
            Color gradientEnd = this._gradientEndColor;
            Color gradientMiddle = this._gradientMiddleColor;
            Color textColor = this._textColor;

            // Inset of the line's start from the item's left edge and of its end from the item
            // width.
            int nMargin = 4;

            // Only draw if the item is not being focused
            if ((e.State & DrawItemState.Focus) == 0)
            {
                // Paint with standard background color
                using (SolidBrush foreBrush = new SolidBrush(SystemColors.Window))
                    e.Graphics.FillRectangle(foreBrush, e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height);

                // Draw the BLACK strip
                if (border > 0)
                {
                    using (Pen pen = new Pen(textColor, border))
                    {
                        e.Graphics.DrawLine(pen,
                            new Point(e.Bounds.X + nMargin, e.Bounds.Y + e.Bounds.Height / 2),
                            new Point(e.Bounds.Width - nMargin, e.Bounds.Y + e.Bounds.Height / 2));
                    }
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
                if (border > 0)
                {
                    using (Pen pen = new Pen(textColor, border))
                    {
                        e.Graphics.DrawLine(pen,
                            new Point(e.Bounds.X + nMargin, e.Bounds.Y + e.Bounds.Height / 2),
                            new Point(e.Bounds.Width - nMargin, e.Bounds.Y + e.Bounds.Height / 2));
                    }
                }
            }
        }
        /// <summary>
        /// Fills rect with a gradient running top to bottom at Angle 90: LightColor at the top,
        /// DarkColor at the middle and MiddleColor at the bottom. The two stops at 0.5 share
        /// DarkColor, so the halves meet without a step. White is painted first so partly
        /// transparent palette colours blend over white rather than over what was drawn before.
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

/*
 * Shows a header-styled strip of eight designer buttons plus a special button, lays the buttons
 * out in rows, colors them through shared Krypton palettes, fits label text to button width and
 * animates its own height open and shut. Buttons are found by name, a prefix plus a 1-based index,
 * so every public setter builds a name and the private overloads resolve it through
 * GetButtonByName, which also searches service buttons created beyond the fixed set. Clicks and
 * mouse events are turned back into that index and re-raised with the panel's Position. The "..."
 * button opens a FrmMore dialog holding clones of the buttons, and once it exists the text and
 * palette setters update those clones too. Expand and Collapse set a signed step and start timer1,
 * whose ticks change the height until it reaches the expand height or zero and then raise
 * OnExpanded or OnCollapsed.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Reflection;

using ComponentFactory.Krypton.Toolkit;

using TelneRel.Extensions;

namespace TelneRel.Controls.PolyWidget
{
    partial class PWPanel : UserControl
    {
        #region Constants

        /// <summary>
        /// Saturation factors passed to ColorPro.ModifySaturation for the tracking,
        /// default-override and focus-override back colors in the Pastel style; BRIDISABLED is the
        /// brightness factor used for disabled backs.
        /// </summary>
        private const Double SATTRACK = 1.2;
        private const Double SATDEFAULT = 1.4;
        private const Double SATFOCUS = 1.6;
        private const Double BRIDISABLED = 1.3;
        /// <summary>
        /// MARGINS is added to a measured line width before it is compared with the button width;
        /// SPACEBETWEEEN is the widest gap AutoSizePanelToButtons leaves before the special button;
        /// TRUNCLEN is the length led text is cut to.
        /// </summary>
        private const int MARGINS = 2;
        private const int SPACEBETWEEEN = 48;
        private const int TRUNCLEN = 4;

        #endregion

        #region Events
        
        /// <summary>
        /// Button events carry the panel's Position and the 1-based index parsed from the sender's
        /// name; OnSpecialButtonClick shares the click delegate, but its index comes from the
        /// special-button prefix.
        /// </summary>
        public event Delegates.OnButtonClickHandler OnButtonClick;
        public event Delegates.OnButtonClickHandler OnSpecialButtonClick;
        public event Delegates.OnButtonMouseDownHandler OnButtonMouseDown;
        public event Delegates.OnButtonMouseEnterHandler OnButtonMouseEnter;
        public event Delegates.OnButtonMouseLeaveHandler OnButtonMouseLeave;

        /// <summary>
        /// OnExpanded is raised once, when an expansion reaches the expand height; OnCollapsed is
        /// raised when a collapse reaches zero, and also, with null sender and args, by
        /// RaiseRefresh during expansion and after auto-sizing.
        /// </summary>
        public event Delegates.OnExpanderClickHandler OnExpanded;
        public event Delegates.OnExpanderClickHandler OnCollapsed;

        #endregion

        #region Variables

        /// <summary>
        /// Chooses the header borders and, for Up, makes SetHeight move Top so that the bottom edge
        /// stays where it is.
        /// </summary>
        private PWEnums.VerticalPosition mPosition;

        /// <summary>
        /// Signed pixels per timer tick: plus mIncrement while expanding, minus mIncrement while
        /// collapsing; ToExpand reads its sign.
        /// </summary>
        private int mDirection = 0;
        private int mIncrement = 10;
        /// <summary>
        /// Full height the animation grows to; the constructor records the designer height (64)
        /// here.
        /// </summary>
        private int mExpandHeight = 0;

        /// <summary>
        /// Prefixes that, followed by a 1-based number, form button names such as "button3" or
        /// "specialButton1"; every index-based method and every event handler relies on this
        /// naming.
        /// </summary>
        private string mButtonName = "button";
        private string mSpecialButtonName = "specialButton";
        private int mMaxButtons = 0;
        private int mMaxSpecialButtons = 0;
        /// <summary>
        /// Count of fixed numbered buttons; ShowButtons stops at it, RealignRows uses it as the
        /// column count for service buttons, and GetButtonsCount adds the service buttons to it.
        /// </summary>
        private int mButtonsLimit = 8;

        /// <summary>
        /// Gap in pixels kept around a control placed by InglobeControl; mLedBorderOffset is added
        /// to every measured text width.
        /// </summary>
        private int mInglobeBorder = 5;
        private int mLedBorderOffset = 10;

        private int mButtonRows = 1;

        /// <summary>
        /// CreatePalettes rebuilds these each time a color style is chosen, so the fields point at
        /// the latest instances.
        /// </summary>
        private KryptonPalette pltRed;
        private KryptonPalette pltGreen;
        private KryptonPalette pltBlue;
        private KryptonPalette pltYellow;
        private KryptonPalette pltViolet;

        /// <summary>
        /// Holds pltStandard plus every palette CreatePalette made in the last CreatePalettes call;
        /// SetButtonsColorStyle styles each entry.
        /// </summary>
        private List<KryptonPalette> mPalettes;
        /// <summary>
        /// Lower size bounds enforced by the Resize handler; they stay 0 until InglobeControl sets
        /// them.
        /// </summary>
        private int mMinHeight;
        private int mMinWidth;

        /// <summary>
        /// Created in the constructor by SetToolTips; every text and tooltip setter calls it, so it
        /// has to exist before any of them runs.
        /// </summary>
        private ToolTip mToolTips;
        /// <summary>
        /// Extra buttons cloned from button1 when SetButtonProperties names a button that does not
        /// exist; null until the first one is made, which also shows buttonN.
        /// </summary>
        private List<KryptonButton> mServiceButtons;
        /// <summary>
        /// Last dialog opened by buttonN; once set, the text and palette setters also update its
        /// cloned buttons.
        /// </summary>
        private FrmMore mFrmMore;

        #endregion

        #region Properties

        public PWEnums.VerticalPosition Position
        {
            get
            {
                return this.mPosition;
            }
            set
            {
                // The field is stored before SetPosition, so timer-driven height changes and
                // raised events use the new value.
                this.mPosition = value;
                this.SetPosition(this.mPosition);
            }
        }

        public int MaxButtons
        {
            get
            {
                return this.mMaxButtons;
            }
            set
            {
                // Assigning lays the buttons out again at once; a value of 0 hides every numbered
                // button.
                this.mMaxButtons = value;
                this.ShowButtons(this.mButtonName, this.mMaxButtons);
            }
        }

        public int MaxSpecialButtons
        {
            get
            {
                return this.mMaxSpecialButtons;
            }
            set
            {
                this.mMaxSpecialButtons = value;
                this.ShowButtons(this.mSpecialButtonName, this.mMaxSpecialButtons);
            }
        }

        public int ButtonRows
        {
            get
            {
                return this.mButtonRows;
            }
            set
            {
                // ShowButtons clamps a value below 1 back to 1 before dividing by it.
                this.mButtonRows = value;
                this.ShowButtons();
            }
        }

        #endregion

        #region Constructors

        public PWPanel()
        {
            // The designer controls must exist before any setter below touches them.
            this.InitializeComponent();

            // The button strip takes the header's back color, so the strip and the header match.
            this.pnlMain.BackColor = this.pnlHeader.StateCommon.Back.Color1;

            // Palettes are prepared before the buttons are shown; the two Max setters then run
            // ShowButtons for each prefix, and the call after them lays out both again.
            this.InitPaletteLed();
            this.CreatePalettes(PWEnums.ButtonColorStyleType.Default);

            this.MaxButtons = 8;
            this.MaxSpecialButtons = 1;
            this.ShowButtons();
            // The text setters call mToolTips, so they depend on this having run.
            this.SetToolTips();

            // Tick interval in milliseconds for the height animation.
            this.timer1.Interval = 15;
            this.timer1.Tick += this.timer1_Tick;

            // The designer height becomes the full expanded height.
            this.SetExpandHeight(this.Height);
        }

        #endregion

        #region @@@ Expand @@@ Collapse

        /// <summary>
        /// A height of zero or less counts as collapsed; the Resize handler, ShowButtons and
        /// RaiseRefresh all skip work in that state.
        /// </summary>
        internal bool IsCollapsed()
        {
            if (this.Height > 0)
                return false;
            else
                return true;
        }

        /// <summary>
        /// Does nothing when the height is already zero; otherwise it starts shrinking from the
        /// current height.
        /// </summary>
        internal void Collapse()
        {
            if (!(this.Height > 0))
                return;

            this.mDirection = -this.mIncrement;
            this.StartExpand();
        }

        /// <summary>
        /// Does nothing when the height is already at or above the expand height; StartExpand then
        /// resets the height to 0, so the animation always grows from empty.
        /// </summary>
        internal void Expand()
        {
            if (!(this.Height < this.mExpandHeight))
                return;

            this.mDirection = this.mIncrement;
            this.StartExpand();
        }

        internal int GetExpandHeight()
        {
            return this.mExpandHeight;
        }

        /// <summary>
        /// delta lets a caller add to a base height in one call, e.g. SetExpandHeight(64, 58)
        /// stores 122.
        /// </summary>
        internal void SetExpandHeight(int value, int delta=0)
        {
            this.mExpandHeight = value + delta;
        }

        /// <summary>
        /// The timer runs only while an animation is in progress, so this is true from StartExpand
        /// until the tick that reaches a limit.
        /// </summary>
        public bool ExpandingOrCollapsing()
		{
			if (this.timer1.Enabled)
				return true;
			else
				return false;
		}

        #endregion

        #region @@@ Getters

        /// <summary>
        /// Index-based getters and setters build the name from mButtonName and the 1-based index
        /// (index 3 gives "button3"), then defer to the name overloads below.
        /// </summary>
        internal PWEnums.Palettes GetButtonPalette(int index)
        {
            var name = this.mButtonName + index.ToString();
            return this.GetButtonPalette(name);
        }

        internal void SetButtonPalette(int index, PWEnums.Palettes palette)
        {
            var name = this.mButtonName + index.ToString();
            this.SetButtonPalette(name, palette);
        }

        internal void SetSpecialButtonPalette(int index, PWEnums.Palettes palette)
        {
            var name = this.mSpecialButtonName + index.ToString();
            this.SetButtonPalette(name, palette);
        }

        internal void SetButtonText(int index, string text)
        {
            var name = this.mButtonName + index.ToString();
            this.SetButtonText(name, text);
        }

        internal void SetButtonText(int index, string text, string toolTip)
        {
            var name = this.mButtonName + index.ToString();
            this.SetButtonText(name, text, toolTip);
        }

        internal void SetButtonToolTipext(int index, string toolTip)
        {
            var name = this.mButtonName + index.ToString();
            this.SetButtonToolTipext(name, toolTip);
        }

        /// <summary>
        /// Returns null when no fixed or service button carries the name, e.g. for index 0 or for
        /// an index past the last button.
        /// </summary>
        internal Control GetButton(int index)
        {
            var name = this.mButtonName + index.ToString();
            return this.GetButtonByName(name);
        }

        internal Control GetSpecialButton(int index)
        {
            var name = this.mSpecialButtonName + index.ToString();
            return GetButtonByName(name);
        }

        internal ButtonProperties GetButtonProperties(int index)
        {
            var name = this.mButtonName + index.ToString();
            return this.GetButtonProperties(name);
        }

        /// <summary>
        /// For an index with no existing button, this creates a service button with that name (see
        /// SetButtonProperties).
        /// </summary>
        internal void SetButtonProperties(int index, ButtonProperties properties)
        {
            var name = this.mButtonName + index.ToString();
            this.SetButtonProperties(name, properties);
        }
 
        internal void SetSpecialButtonText(int index, string text)
        {
            var name = this.mSpecialButtonName + index.ToString();
            this.SetButtonText(name, text);
        }

        internal int GetButtonsLimit()
        {
            return this.mButtonsLimit;
        }

        internal void SetButtonsLimit(int value)
        {
            this.mButtonsLimit = value;
        }

        /// <summary>
        /// Fixed button limit plus the number of service buttons made so far: 8 with none, 11 with
        /// three.
        /// </summary>
        internal int GetButtonsCount()
        {
            var num = this.mButtonsLimit;

            if (this.mServiceButtons != null)
                num += this.mServiceButtons.Count;

            return num;
        }
        
         #endregion

        #region @@@ Inglobed Methods

        /// <summary>
        /// Moves the control from its old parent into this panel, places it mInglobeBorder pixels
        /// from the top-left and brings it above the header and strip. It then sizes the panel to
        /// wrap it with that border on every side, so a 200x100 control gives a 210x110 panel.
        /// </summary>
        internal void InglobeControl(Control control, int minHeight, int minWidth)
        {
            if (control == null)
                return;

            if (control.Parent != null)
                control.Parent.Controls.Remove(control);

            this.Controls.Add(control);

            control.Top = this.mInglobeBorder;
            control.Left = this.mInglobeBorder;
            control.Visible = true;
            control.BringToFront();

            this.Width = control.Width + this.mInglobeBorder * 2;
            this.Height = control.Height + this.mInglobeBorder * 2;

            // The all-sides anchor is set after the panel is resized, so the control keeps its
            // size during that resize and stretches only with later resizes of the panel.
            control.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;

            // With these bounds set, the Resize handler stops the panel from shrinking below them.
            this.mMinHeight = minHeight;
            this.mMinWidth = minWidth;
        }

        internal int GetBorderRounding()
        {
            return this.pnlHeader.StateCommon.Border.Rounding;
        }

        #endregion

        #region @@@ Enable/Disable

        internal void SetButtonEnabled(int index, bool enabled)
        {
            // A name with no button is ignored.
            var name = this.mButtonName + index.ToString();
            this.SetButtonEnabled(name, enabled);
        }

        internal void SetMoreButtonEnabled(bool enabled)
        {
            this.SetButtonEnabled(this.buttonN, enabled);
        }

        #endregion

        #region @@@ Aparience

        internal void AutoSizePanel()
        {
            this.AutoSizePanelToButtons();
        }

        /// <summary>
        /// New Red to Violet instances replace the old ones. A button keeps whichever palette
        /// object it already holds until SetButtonPalette assigns it again, and this method does
        /// that only for the special buttons, all of which are set to Blue.
        /// </summary>
        internal void SetButtonsColorStyle(PWEnums.ButtonColorStyleType style)
        {
            this.CreatePalettes(style);

            foreach (var palette in this.mPalettes)
            {
                this.SetButtonColorStyle(palette, style);
            }

            //// Default Pallete for Special Buttons

            for (var i = 0; i < this.mMaxSpecialButtons; i++)
            {
                // Special buttons are numbered from 1, so the loop passes i + 1.
                this.SetSpecialButtonPalette(i + 1, PWEnums.Palettes.Blue);
            }
        }

        internal void SetSpecialButtonEnabled(int index, bool value)
        {
            var name = this.mSpecialButtonName + index.ToString();
            this.SetButtonEnabled(name, value);
        }

        #endregion

        #region @@@ Others

        /// <summary>
        /// Null until buttonN has opened the dialog at least once.
        /// </summary>
        internal PictureBox GetFrmMorePreview()
        {
            if (this.mFrmMore != null)
                return this.mFrmMore.GetFrmMorePreview();
            else
                return null;
        }
        
        /// <summary>
        /// Places each service button under a numbered button in a later row and returns how many
        /// extra pixels of height they need beyond the panel, or 0 when there are none or all of
        /// them fit.
        /// </summary>
        internal int RealignRows()
        {
            // No Service Buttons
            if (this.mServiceButtons == null || !(this.mServiceButtons.Count > 0))
                return 0;

            var panelHeight = this.Height;
            var buttonBottom = this.button1.Bottom;
            var bottom = buttonBottom;
            // Horizontal gap between adjacent buttons, reused as the vertical gap between rows: 68
            // - 62 = 6 with the designer layout.
            var offSet = this.button2.Left - this.button1.Right;

            for (var index = 0; index < this.mServiceButtons.Count; index++)
            {
                // The service button at list position index goes in column (index mod limit) + 1
                // and row (limit + index) / limit. With limit 8, index 0 goes under button1 in row
                // 1 and index 9 under button2 in row 2.
                var colIdx = ((this.mButtonsLimit + index) % this.mButtonsLimit) + 1;
                var rowIdx = ((this.mButtonsLimit + index) / this.mButtonsLimit);
                var button = this.GetButtonByName(this.mButtonName + colIdx.ToString());
                this.mServiceButtons[index].Left = button.Left;
                // With the designer sizes, the top of row 1 is 5 + (52 + 6) = 63, so its bottom is
                // 115.
                this.mServiceButtons[index].Top = button.Top + ((button.Height + offSet) * rowIdx);

                if (bottom < this.mServiceButtons[index].Bottom)
                   bottom = this.mServiceButtons[index].Bottom;
            }

            // The result is measured from button1's bottom: 115 - 57 = 58 for one extra row on a
            // 64-pixel panel, a value that can be added to the expand height through
            // SetExpandHeight's delta.
            if (bottom > panelHeight)
                return bottom - buttonBottom;
            else
                return 0;
        }

        #endregion

        #region @@@ Events

        /// <summary>
        /// Minimum size is enforced only when the panel is open and not animating, because the
        /// animation itself passes through heights below mMinHeight.
        /// </summary>
        private void PWPanel_Resize(object sender, EventArgs e)
        {
            if (this.IsCollapsed())
                return;

            if (this.ExpandingOrCollapsing())
                return;
            
            if (this.Height < this.mMinHeight)
                this.Height = this.mMinHeight;

            if (this.Width < this.mMinWidth)
                this.Width = this.mMinWidth;
        }
        
        /// <summary>
        /// The next height is the current height plus the signed step. Reaching or passing
        /// mExpandHeight snaps to it, stops the timer and raises OnExpanded; dropping below one
        /// step snaps to 0, stops and raises OnCollapsed; anything else just applies the height.
        /// Collapsing from 64 by 10 goes 54, 44, 34, 24, 14, then 4 is below 10, so the height
        /// becomes 0.
        /// </summary>
        private void timer1_Tick(object sender, EventArgs e)
        {
            var height = this.Height + this.mDirection;

            if (!(height < this.mExpandHeight))
            {
                this.SetHeight(this.mExpandHeight);

                this.timer1.Enabled = false;

                if (this.OnExpanded != null)
                    this.OnExpanded(sender, e, this.mPosition);
            }
            else if (height < Math.Abs(this.mDirection))
            {
                this.SetHeight(0);

                this.timer1.Enabled = false;

                if (this.OnCollapsed != null)
                    this.OnCollapsed(sender, e, this.mPosition);
            }
            else
            {
                this.SetHeight(height);
            }
        }
        
        /// <summary>
        /// The sender must be a KryptonButton; its index is the text after the "button" prefix in
        /// its Name, so this one handler serves button1 to button8, the service buttons and their
        /// FrmMore clones alike.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            var button = (KryptonButton)sender;
            var index = button.Name.Substring(this.mButtonName.Length).ToInt();

            if (this.OnButtonClick != null)
                this.OnButtonClick(sender, e, this.mPosition, index);

            button = null;
        }

        private void button1_MouseDown(object sender, MouseEventArgs e)
        {
            var button = (KryptonButton)sender;
            var index = button.Name.Substring(this.mButtonName.Length).ToInt();

            if (this.OnButtonMouseDown != null)
                this.OnButtonMouseDown(sender, e, this.mPosition, index);

            button = null;
        }

        private void button1_MouseEnter(object sender, EventArgs e)
        {
            var button = (KryptonButton)sender;
            var index = button.Name.Substring(this.mButtonName.Length).ToInt();

            if (this.OnButtonMouseEnter != null)
                this.OnButtonMouseEnter(sender, e, this.mPosition, index);

            button = null;
        }

        private void button1_MouseLeave(object sender, EventArgs e)
        {
            var button = (KryptonButton)sender;
            var index = button.Name.Substring(this.mButtonName.Length).ToInt();

            if (this.OnButtonMouseLeave != null)
                this.OnButtonMouseLeave(sender, e, this.mPosition, index);

            button = null;
        }

        /// <summary>
        /// The index is parsed after the "specialButton" prefix, e.g. 1 for specialButton1.
        /// </summary>
        private void specialButton1_Click(object sender, EventArgs e)
        {
            var button = (KryptonButton)sender;
            var index = button.Name.Substring(this.mSpecialButtonName.Length).ToInt();
            
            if (this.OnSpecialButtonClick != null)
                this.OnSpecialButtonClick(sender, e, this.mPosition, index);

            button = null;
        }

        /// <summary>
        /// Builds the list shown in FrmMore: clones of the eight fixed buttons first, then of every
        /// service button, in that order.
        /// </summary>
        private void buttonN_Click(object sender, EventArgs e)
        {
            var controls = new List<Control>();
            controls.Add(this.Clone(this.button1));
            controls.Add(this.Clone(this.button2));
            controls.Add(this.Clone(this.button3));
            controls.Add(this.Clone(this.button4));
            controls.Add(this.Clone(this.button5));
            controls.Add(this.Clone(this.button6));
            controls.Add(this.Clone(this.button7));
            controls.Add(this.Clone(this.button8));

            if (this.mServiceButtons != null)
            {
                foreach (var button in this.mServiceButtons)
                {
                    controls.Add(this.Clone(button));
                }
            }
            
            // Clone copies properties but not event subscriptions, so each clone gets the panel's
            // handlers here; because Name is copied, a clone reports the same index as its source.
            foreach (var control in controls)
            {
                control.Click += this.button1_Click;
                control.MouseDown += this.button1_MouseDown;
                control.MouseEnter += this.button1_MouseEnter;
                control.MouseLeave += this.button1_MouseLeave;
            }

            this.mFrmMore = new FrmMore();
            // Requires the panel's parent to be a PolyWidget, or the cast throws
            // InvalidCastException; the dialog takes its title from that widget's HeaderText.
            this.mFrmMore.Text = ((PolyWidget)this.Parent).HeaderText;
            this.mFrmMore.Icon = this.ParentForm.Icon;
            this.mFrmMore.BackColor = this.BackColor;

            // Places the dialog, using the panel and parent offsets, so that its right edge ends
            // 15 pixels past buttonN's left edge; if that puts it left of 0, it is moved to start
            // just right of buttonN.
            this.mFrmMore.Left = this.Left + this.Parent.Left + this.buttonN.Left - this.mFrmMore.Width + 15;

            if (this.mFrmMore.Left < 0)
                this.mFrmMore.Left = this.Left + this.Parent.Left + this.buttonN.Left + this.buttonN.Width;

            this.mFrmMore.Top = this.Top + this.Parent.Top + this.buttonN.Top;

            // mFrmMore keeps the dialog after ShowDialog returns, so later text and palette
            // changes still reach its clones and GetFrmMorePreview still returns its preview.
            this.mFrmMore.SetItems(controls);
            this.mFrmMore.ShowDialog();
        }

        #endregion

        #region @@@ Localize Buttons

        /// <summary>
        /// Visualize the correct number of buttons
        /// </summary>
        private void ShowButtons()
        {
            this.ShowButtons(this.mButtonName, this.mMaxButtons);
            this.ShowButtons(this.mSpecialButtonName, this.mMaxSpecialButtons);
        }

        /// <summary>
        /// Lays out up to mButtonsLimit buttons named prefix1, prefix2 and so on in mButtonRows
        /// rows, shows the first max of them and hides the rest, then shows or hides the service
        /// buttons. It stops at the first name with no button, so for the special prefix the lookup
        /// of specialButton2 ends the loop.
        /// </summary>
        private void ShowButtons(string prefix, int max)
        {
            // Start point and steps match the designer grid: columns at 1, 68, 135 and on (61 + 6
            // apart), rows at 5, 63 and on (52 + 6 apart).
            var y1 = 5;
            var x1 = 1;
            var addedHeight = 6;

            var offSet = 6; // 6px Distance
            var width = this.button1.Width;
            var height = this.button1.Height;

            var cols = 1;
            var rows = 1;

            if (this.mButtonRows < 1)
                this.mButtonRows = 1;
            
            // colLimit is the number of buttons per row, rounded up when max does not divide
            // evenly. For eight buttons in three rows, 8 / 3 = 2 with remainder 2, so (8 + 3 - 1) / 3
            // = 3 per row. Eight buttons in one row gives 8.
            var colLimit = max / this.mButtonRows;
            var mod = max % this.mButtonRows;

            if (mod > 0)
                colLimit = (max + this.mButtonRows - 1) / this.mButtonRows;

            if (colLimit < 1)
                colLimit = 1;

            for (var index = 0; index < this.mButtonsLimit; index++)
            {
                var name = prefix + (index + 1).ToString();
                var button = this.GetButtonByName(name);

                if (button == null)
                    break;

                if ((max > 0) && (index < max))
                {
                    button.Visible = true;

                    // Only buttons anchored Left or Top are moved on that axis; specialButton1 is
                    // anchored Top and Right, so its horizontal place comes from the designer and
                    // from later resizes.
                    if ((button.Anchor & AnchorStyles.Left) == AnchorStyles.Left)
                        button.Left = x1 + ((cols - 1) * (width + offSet));

                    if ((button.Anchor & AnchorStyles.Top) == AnchorStyles.Top)
                        button.Top = y1 + ((rows - 1) * (height + addedHeight));

                    // A full row wraps to the next one. The height grows to (52 + 6) times the
                    // current row count only on the non-wrapping branch and only while the panel
                    // is open, and it is never reduced here.
                    if (cols + 1 > colLimit)
                    {
                        cols = 1;
                        rows += 1;
                    }
                    else
                    {
                        cols += 1;

                        if (!this.IsCollapsed())
                            if (this.Height < (height + addedHeight) * rows)
                                this.Height = (height + addedHeight) * rows;
                    }
                }
                else
                    button.Visible = false;

                button = null;
            }

            if ((this.mServiceButtons != null) && (this.mServiceButtons.Count > 0))
            {
                for (var index = 0; index < this.mServiceButtons.Count; index++)
                {
                    var button = this.mServiceButtons[index];

                    if (button == null)
                        break;

                    // A service button at list position index is shown when index plus
                    // mButtonsLimit is no more than max.
                    if (index + this.mButtonsLimit <= max)
                        button.Visible = true;
                    else
                        button.Visible = false;
                }
            }
        }

        /// <summary>
        /// Fits the panel width to the visible buttons. right is the furthest right edge and left
        /// the smallest left edge among visible KryptonButtons in the strip, and delta keeps the
        /// designer margin between panel and strip (700 - 680 = 20).
        /// </summary>
        private void AutoSizePanelToButtons()
        {
            var left = 0;
            var right = 0;
            
            var delta = this.Width - this.pnlMain.Width;
            
            foreach (var control in this.pnlMain.Controls)
            {
                if (control is KryptonButton)
                {
                    if (((Control)control).Visible)
                    {
                        if (right == 0 || right < ((Control)control).Right)
                            right = ((Control)control).Right;

                        if (left == 0 || left > ((Control)control).Left)
                            left = ((Control)control).Left;
                    }
                }
            }

            var buttonMax = this.GetButton(this.mMaxButtons);
            var specialButtonMax = this.GetSpecialButton(this.mMaxSpecialButtons);

            // When the gap between the last shown numbered button and the last special button
            // exceeds SPACEBETWEEEN, right is reduced so the gap shrinks to that value. With five
            // buttons, button5 ends at 330 and specialButton1 starts at 578, a gap of 248, so
            // right drops by 200.
            if ((specialButtonMax != null) && (buttonMax != null))
            {
                var offSet = specialButtonMax.Left - buttonMax.Right;

                if (offSet > SPACEBETWEEEN)
                    right -= offSet - SPACEBETWEEEN;
            }

            if (right > 0)
            {
                // With all eight buttons the width is 679 + 1 + 20 = 700. Because pnlMain is
                // anchored on all sides and specialButton1 to the right, a narrower width moves
                // the special button left by the removed amount, leaving the gap at 48 in the
                // five-button case.
                this.Width = right + left + delta;
                this.RaiseRefresh();
            }
        }

        /// <summary>
        /// Signals listeners through OnCollapsed with a null sender and null args, and only while
        /// the panel is open; a collapsed panel raises nothing.
        /// </summary>
        private void RaiseRefresh()
        {
			if (this.IsCollapsed())
				return;

			if (this.OnCollapsed != null)
				this.OnCollapsed(null, null, this.mPosition);
		}

        /// <summary>
        /// Up drops the header's bottom border and Down drops its top border, while Center draws
        /// all four; any other value leaves the borders unchanged.
        /// </summary>
        private void SetPosition(PWEnums.VerticalPosition position)
        {
            switch (position)
            {
                case PWEnums.VerticalPosition.Up:
                    this.pnlHeader.StateCommon.Border.DrawBorders = PaletteDrawBorders.Top | PaletteDrawBorders.Left | PaletteDrawBorders.Right;
                    break;
                case PWEnums.VerticalPosition.Center:
                    this.pnlHeader.StateCommon.Border.DrawBorders = PaletteDrawBorders.All;
                    break;
                case PWEnums.VerticalPosition.Down:
                    this.pnlHeader.StateCommon.Border.DrawBorders = PaletteDrawBorders.Bottom | PaletteDrawBorders.Left | PaletteDrawBorders.Right;
                    break;
            }
        }

        #endregion

        #region @@@ Expand @@@ Collapse

        /// <summary>
        /// When expanding, the panel is made visible and set to height 0 before the timer starts; a
        /// collapse starts from the current height.
        /// </summary>
        private void StartExpand()
        {
            if (this.ToExpand())
            {
                this.Visible = true;
                this.Height = 0;
            }

            this.timer1.Enabled = true;
        }
        
        private bool ToExpand()
        {
            if (this.mDirection > 0)
                return true;
            else
                return false;
        }

        /// <summary>
        /// For an Up panel, Top is set to mExpandHeight minus the height, so Top plus Height stays
        /// equal to mExpandHeight and the panel grows and shrinks from its bottom edge. Each step
        /// of an expansion also raises the refresh signal.
        /// </summary>
        private void SetHeight(int height)
        {
            this.Height = height;

            if (this.mPosition == PWEnums.VerticalPosition.Up)
                this.Top = this.mExpandHeight - this.Height;

            if (ToExpand())
                this.RaiseRefresh();
        }

        #endregion

        #region @@@ Buttons

        /// <summary>
        /// Looks the name up among the strip's controls, where a missing key gives null, then falls
        /// back to the service button list, so a fixed button wins when names clash.
        /// </summary>
        private KryptonButton GetButtonByName(string name)
        {
            var button = (KryptonButton)this.pnlMain.Controls[name];

            if (button == null && this.mServiceButtons != null)
                button = this.mServiceButtons.Find(x => x.Name == name);

            return button;
        }

        #region Palette

        /// <summary>
        /// Maps the button's palette object back to an enum by reference; an unknown button, or a
        /// palette that is not one of the current fields, reads as Standard.
        /// </summary>
        private PWEnums.Palettes GetButtonPalette(string name)
        {
            var button = this.GetButtonByName(name);

            if (button == null)
                return PWEnums.Palettes.Standard;

            if (button.Palette == this.pltStandard)
                return PWEnums.Palettes.Standard;
            else if (button.Palette == this.pltRed)
                return PWEnums.Palettes.Red;
            else if (button.Palette == this.pltGreen)
                return PWEnums.Palettes.Green;
            else if (button.Palette == this.pltBlue)
                return PWEnums.Palettes.Blue;
            else if (button.Palette == this.pltYellow)
                return PWEnums.Palettes.Yellow;
            else if (button.Palette == this.pltViolet)
                return PWEnums.Palettes.Violet;
            else
                return PWEnums.Palettes.Standard;
        }

        /// <summary>
        /// Applies the palette to the panel's button and, if the More dialog has been opened, to
        /// its clone with the same name.
        /// </summary>
        private void SetButtonPalette(string name, PWEnums.Palettes palette)
        {
            KryptonButton button = this.GetButtonByName(name);

            if (button != null)
                button = this.SetButtonPalette(button, palette);

            if (this.mFrmMore != null)
            {
                button = this.mFrmMore.GetButtonByName(name);

                if (button != null)
                    button = this.SetButtonPalette(button, palette);
            }

            button = null;
        }

        /// <summary>
        /// Picks the palette and the matching LED image. Every button gets the palette, but the
        /// image is applied only to led-style buttons, onto the button's own StateCommon back.
        /// </summary>
        private KryptonButton SetButtonPalette(KryptonButton button, PWEnums.Palettes palette)
        {
            KryptonPalette newPalette = null;
            Bitmap image = null;

            switch (palette)
            {
                case PWEnums.Palettes.Standard:
                    newPalette = this.pltStandard;
                    image = TelneRel.Properties.Resources.ledgrey;
                    break;
                case PWEnums.Palettes.Red:
                    newPalette = this.pltRed;
                    image = TelneRel.Properties.Resources.ledred;
                    break;
                case PWEnums.Palettes.Green:
                    newPalette = this.pltGreen;
                    image = TelneRel.Properties.Resources.ledgreen;
                    break;
                case PWEnums.Palettes.Blue:
                    newPalette = this.pltBlue;
                    image = TelneRel.Properties.Resources.ledblue;
                    break;
                case PWEnums.Palettes.Yellow:
                    newPalette = this.pltYellow;
                    image = TelneRel.Properties.Resources.ledyellow;
                    break;
                case PWEnums.Palettes.Violet:
                    newPalette = this.pltViolet;
                    image = TelneRel.Properties.Resources.ledviolet;
                    break;
            }

            // Disabled colors are derived before the palette is assigned, and only for a button
            // that is currently disabled.
            this.SetDisabledColors(button, newPalette);

            if (button.Palette != newPalette)
                button.Palette = newPalette;

            if (this.GetButtonStyle(button) == PWEnums.ButtonStyleType.Led)
            {
                button.StateCommon.Back.Image = image;
                button.Invalidate();
            }

            button = null;
            newPalette = null;
            image = null;

            return button;
        }

        /// <summary>
        /// Writes into the shared palette, so every button using it gets the same disabled back
        /// colors: each StateCommon back color passed through ColorPro.ModifyBrightness with
        /// BRIDISABLED.
        /// </summary>
        private void SetDisabledColors(KryptonButton button, KryptonPalette newPalette)
        {
            if (button.Enabled)
                return;

            newPalette.ButtonStyles.ButtonStandalone.StateDisabled.Back.Color1 =
                ColorPro.ModifyBrightness(newPalette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1, BRIDISABLED);

            newPalette.ButtonStyles.ButtonStandalone.StateDisabled.Back.Color2 =
                ColorPro.ModifyBrightness(newPalette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2, BRIDISABLED);
        }

        /// <summary>
        /// A zero border width marks a led; pltLed and CopyPropertiesButton set width 0, while
        /// pltStandard uses 2.
        /// </summary>
        private PWEnums.ButtonStyleType GetButtonStyle(KryptonButton button)
        {
            if (button.StateCommon.Border.Width == 0)
                return PWEnums.ButtonStyleType.Led;
            else
                return PWEnums.ButtonStyleType.Button;
        }

        #endregion

        #region Text

        /// <summary>
        /// Updates the panel button and, if present, the FrmMore clone with the same name; either
        /// of them may be missing.
        /// </summary>
        private void SetButtonText(string name, string text)
        {
            var button = this.GetButtonByName(name);

            if (button != null)
                this.SetButtonText(button, text);

            if (this.mFrmMore != null)
            {
                button = this.mFrmMore.GetButtonByName(name);
                
                if (button != null)
                    this.SetButtonText(button, text);
            }
            
            button = null;
        }

        /// <summary>
        /// Unlike the two-argument name overload, this changes only the panel's button, not a
        /// FrmMore clone.
        /// </summary>
        private void SetButtonText(string name, string text, string toolTip)
        {
            KryptonButton button = this.GetButtonByName(name);

            if (button == null)
                return;
      
            this.SetButtonText(button, text, toolTip);
            button = null;
        }

        /// <summary>
        /// Skips when the button already shows this text, or the form StringExtension.Truncate
        /// gives with TRUNCLEN, which is what CheckButtonTextWidth leaves on a led. Otherwise it
        /// sets the text, uses the same text as the tooltip and fits it to the button.
        /// </summary>
        private void SetButtonText(KryptonButton button, string text)
        {
            if ((button.Text == text) ||
                (button.Text == StringExtension.Truncate(text, TRUNCLEN)))
                return;

            button.Text = text;
            this.mToolTips.SetToolTip(button, text);

            this.CheckButtonTextWidth(button, text);
        }

        /// <summary>
        /// Unchanged text alone does not skip the update; the tooltip must match as well.
        /// </summary>
        private void SetButtonText(KryptonButton button, string text, string toolTip)
        {
            if ((button.Text == text) ||
                (button.Text == StringExtension.Truncate(text, TRUNCLEN)))
            {
                if (this.mToolTips.GetToolTip(button) == toolTip)
                    return;
            }

            // The tooltip here is the separate toolTip argument, not the text.
            button.Text = text;
            this.mToolTips.SetToolTip(button, toolTip);

            this.CheckButtonTextWidth(button, text);
        }

        private void SetButtonToolTipext(string name, string toolTip)
        {
            KryptonButton button = this.GetButtonByName(name);

            if (button == null)
                return;

            this.SetButtonToolTipext(button, toolTip);
            button = null;
        }

        private void SetButtonToolTipext(KryptonButton button, string toolTip)
        {
            if (this.mToolTips.GetToolTip(button) == toolTip)
                return;

            this.mToolTips.SetToolTip(button, toolTip);
        }

        /// <summary>
        /// Checks if the text does not fit the size of the button.
        /// For normal buttons the text is not cut, however, it changes the separators,
        /// for the fall line, with the objective to have a greater
        /// space to show the text of the button. For leds the text is truncated.
        /// </summary>
        /// <param name="button"></param>
        private void CheckButtonTextWidth(KryptonButton button, string text)
        {
            // Null or empty text needs no fitting.
            if (String.IsNullOrEmpty(text))
                return;

            var textChanged = false;
            // Each Environment.NewLine-separated line is trimmed and measured on its own. A line
            // fits when the button width is at least its measured width plus mLedBorderOffset plus
            // MARGINS, so on a 61-pixel button a line measuring at most 49 pixels fits.
            var lines = text.Split(new string[] { Environment.NewLine }, StringSplitOptions.None);

            for (var index = 0; index < lines.Length; index ++)
            {
                lines[index] = lines[index].Trim();

                var textWidth = this.GetTextWidth(button, lines[index]);

                if (button.Width >= textWidth + MARGINS)
                    continue;

                var style = this.GetButtonStyle(button);

                // A line that is too wide on a normal button is broken at its spaces, or at its
                // underscores when it has no space; on a led it is truncated to TRUNCLEN.
                switch (style)
                {
                    case PWEnums.ButtonStyleType.Button:
                        lines[index] = this.SetNewLine(lines[index], " ", "_");
                        textChanged = true;
                        break;
                    case PWEnums.ButtonStyleType.Led:
                        lines[index] = StringExtension.Truncate(lines[index], TRUNCLEN);
                        textChanged = true;
                        break;
                }

                // After any change, the lines are rejoined with Environment.NewLine and written to
                // the button; lines already processed keep their new form for the rest of the
                // loop.
                if (textChanged)
                {
                    text = String.Join(Environment.NewLine, lines);
                    button.Text = text;
                }
            }
        }

        /// <summary>
        /// Measures with the button's font on a Graphics created from this panel, which the using
        /// block disposes, and adds mLedBorderOffset (10) to the result.
        /// </summary>
        private int GetTextWidth(KryptonButton button, string text)
        {
            var width = 0;

            using (var g = this.CreateGraphics())
            {
                width = (int)g.MeasureString(text, button.Font).Width + this.mLedBorderOffset;
            }

            return width;
        }

        /// <summary>
        /// Breaks are inserted as "\n". sep2 is used only when replacing sep1 changed nothing:
        /// "Open_File" becomes "Open\nFile", while "Open File_Now" becomes "Open\nFile_Now".
        /// </summary>
        private string SetNewLine(string text, string sep1, string sep2)
        {
            var txt = text;
            text = text.Replace(sep1, "\n");
            
            if (text == txt)
                text = text.Replace(sep2, "\n");

            text = this.LimitTo1NewLine(text);
            return text;
        }

        /// <summary>
        /// Keeps the first break and joins everything after it with spaces, so "A\nB\nC" becomes
        /// "A\nB C"; text with one break or none is returned as it is.
        /// </summary>
        private string LimitTo1NewLine(string text)
        {
            var lines = text.Split('\n');
            
            if (lines.Length > 2)
            {
                text = lines[0] + "\n";

                for (var i = 1; i < lines.Length; i++)
                {
                    text = text + lines[i] + " ";
                }

                text = text.TrimEnd();
            }

            return text;
        }

        #endregion

        #region Properties Separated

        /// <summary>
        /// Returns null for an unknown name. ButtonStyle is always reported as Button, whatever the
        /// button's actual style.
        /// </summary>
        private ButtonProperties GetButtonProperties(string name)
        {
            var button = this.GetButtonByName(name);

            if (button == null)
                return null;
            
            var properties = new ButtonProperties();
            properties.Text = button.Text;
            properties.Tag = button.Tag;
            properties.ButtonStyle = PWEnums.ButtonStyleType.Button;

            button = null;

            return properties;
        }

        /// <summary>
        /// An unknown name creates a service button first, which the second lookup finds in
        /// mServiceButtons. The text goes through SetButtonText so that it is fitted, and a Led
        /// style copies pltLed's look onto the button.
        /// </summary>
        private void SetButtonProperties(string name, ButtonProperties properties)
        {
            var button = this.GetButtonByName(name);

            if (button == null)
            {
                this.AddServiceButton(name);
                button = this.GetButtonByName(name);
            }

            if (button == null)
                return;

            this.SetButtonText(button, properties.Text);
            button.Tag = properties.Tag;
            this.CopyPropertiesButton(button, properties.ButtonStyle);

            button = null;
        }

        /// <summary>
        /// The first service button creates the list and shows buttonN. Each one is a clone of
        /// button1 that takes the requested name as both Name and Text, with only Click and
        /// MouseDown wired.
        /// </summary>
        private void AddServiceButton(string name)
        {
            if (this.mServiceButtons == null)
            {
                this.mServiceButtons = new List<KryptonButton>();
                this.buttonN.Visible = true;
            }

            KryptonButton button = (KryptonButton)this.Clone(this.button1);
            button.Name = name;
            button.Text = name;
            button.Tag = null;
            button.Click += this.button1_Click;
            button.MouseDown += this.button1_MouseDown;

            this.mServiceButtons.Add(button);
        }

        /// <summary>
        /// This Methos copy all Properties from Pallete.Led to Button properties
        /// To allow define this Properties to button, and after that, can build the Button
        /// In the code with the same properties in the palette or after.
        /// All this to allow more flexibility building the buttons who aren't fixed.
        /// If You see the Properties in the palette, you can see the same name Properties
        /// in the button. The bad thing is a code with some line of code (Acceptable if you
        /// look the benefits.
        /// </summary>
        /// <param name="button"></param>
        /// <param name="buttonStyleType"></param>
        private void CopyPropertiesButton(KryptonButton button, PWEnums.ButtonStyleType buttonStyleType)
        {
            // Copies into the button's own state objects, so the led look overrides its palette;
            // the text is fitted again afterwards because led text is truncated rather than
            // wrapped.
            if (buttonStyleType == PWEnums.ButtonStyleType.Led)
            {
                this.CopyProperties(this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Back, button.StateCommon.Back);
                this.CopyProperties(this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Border, button.StateCommon.Border);
                this.CopyProperties(this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText, button.StateCommon.Content.ShortText);

                this.CopyProperties(this.pltLed.ButtonStyles.ButtonStandalone.OverrideDefault.Back, button.OverrideDefault.Back);
                this.CopyProperties(this.pltLed.ButtonStyles.ButtonStandalone.OverrideFocus.Back, button.OverrideFocus.Back);

                this.CheckButtonTextWidth(button, button.Text);
            }
        }
        #endregion

        #endregion

        #region @@@ Palettes

        /// <summary>
        /// Configurate the palette with the values by default.
        /// This values change the colors of the button State common.
        /// </summary>
        private void InitPaletteLed()
        {
            // Led backs take the header's colors in the common, default-override and
            // focus-override states, and the led font keeps its name and style at 10 points.
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1 = this.pnlHeader.StateCommon.Back.Color1;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2 = this.pnlHeader.StateCommon.Back.Color2;

            this.pltLed.ButtonStyles.ButtonStandalone.OverrideDefault.Back.Color1 = this.pnlHeader.StateCommon.Back.Color1;
            this.pltLed.ButtonStyles.ButtonStandalone.OverrideDefault.Back.Color2 = this.pnlHeader.StateCommon.Back.Color2;

            this.pltLed.ButtonStyles.ButtonStandalone.OverrideFocus.Back.Color1 = this.pnlHeader.StateCommon.Back.Color1;
            this.pltLed.ButtonStyles.ButtonStandalone.OverrideFocus.Back.Color2 = this.pnlHeader.StateCommon.Back.Color2;

            var currFont = this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Font;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Font = new Font(currFont.Name, 10.0F, currFont.Style);
        }
        
        /// <summary>
        /// Create all palettes used in the Buttons, take the standard and create the rest
        /// </summary>
        /// <param name="style"></param>
        private void CreatePalettes(PWEnums.ButtonColorStyleType style)
        {
            // Rebuilds the list from scratch: pltStandard first, then each palette created below,
            // which CreatePalette adds itself. Default uses named colors and Pastel fixed RGB
            // pairs.
            this.mPalettes = new List<KryptonPalette>();
            this.mPalettes.Add(this.pltStandard);

            switch (style)
            {
                case PWEnums.ButtonColorStyleType.Default:
                    //// Reusing Standard Palette appearance
                    this.pltRed = CreatePalette(this.pltStandard, Color.Red, Color.DarkRed);
                    this.pltGreen = CreatePalette(this.pltStandard, Color.Green, Color.DarkGreen);
                    this.pltBlue = CreatePalette(this.pltStandard, Color.SteelBlue, Color.MidnightBlue);
                    this.pltYellow = CreatePalette(this.pltStandard, Color.Gold, Color.Goldenrod);
                    this.pltViolet = CreatePalette(this.pltStandard, Color.Violet, Color.DarkViolet);
                    break;
                case PWEnums.ButtonColorStyleType.Pastel:
                    this.pltRed = CreatePalette(this.pltStandard, Color.FromArgb(221, 83, 83), Color.FromArgb(214, 54, 54));
                    this.pltGreen = CreatePalette(this.pltStandard, Color.FromArgb(85, 173, 89), Color.FromArgb(48, 100, 52));
                    this.pltBlue = CreatePalette(this.pltStandard, Color.FromArgb(70, 130, 180), Color.FromArgb(29, 88, 164));
                    this.pltYellow = CreatePalette(this.pltStandard, Color.FromArgb(254, 165, 0), Color.FromArgb(157, 84, 16));
                    this.pltViolet = CreatePalette(this.pltStandard, Color.Violet, Color.DarkViolet);
                    break;
            }
        }

        /// <summary>
        /// The new palette starts as a copy of copyFrom's common, disabled and override sections,
        /// then gets a two-color back and the same two colors swapped for its border (border Color1
        /// is backColor2).
        /// </summary>
        private KryptonPalette CreatePalette(KryptonPalette copyFrom, Color backColor1, Color backColor2)
        {
            KryptonPalette palette = new KryptonPalette();

            if (copyFrom != null)
            {
                palette.BasePaletteMode = copyFrom.BasePaletteMode;

                this.CopyProperties(copyFrom.ButtonStyles.ButtonStandalone.StateCommon.Back, palette.ButtonStyles.ButtonStandalone.StateCommon.Back);
                this.CopyProperties(copyFrom.ButtonStyles.ButtonStandalone.StateCommon.Border, palette.ButtonStyles.ButtonStandalone.StateCommon.Border);
                this.CopyProperties(copyFrom.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText, palette.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText);

                this.CopyProperties(copyFrom.ButtonStyles.ButtonStandalone.StateDisabled.Back, palette.ButtonStyles.ButtonStandalone.StateDisabled.Back);
                this.CopyProperties(copyFrom.ButtonStyles.ButtonStandalone.StateDisabled.Border, palette.ButtonStyles.ButtonStandalone.StateDisabled.Border);

                this.CopyProperties(copyFrom.ButtonStyles.ButtonStandalone.OverrideDefault.Back, palette.ButtonStyles.ButtonStandalone.OverrideDefault.Back);
                this.CopyProperties(copyFrom.ButtonStyles.ButtonStandalone.OverrideFocus.Back, palette.ButtonStyles.ButtonStandalone.OverrideFocus.Back);
            }

            palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1 = backColor1;
            palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2 = backColor2;

            palette.ButtonStyles.ButtonStandalone.StateCommon.Border.Color1 = backColor2;
            palette.ButtonStyles.ButtonStandalone.StateCommon.Border.Color2 = backColor1;
            
            this.mPalettes.Add(palette);

            return palette;
        }

        /// <summary>
        /// Copies by name: every public property of the destination is read from the source
        /// property of the same name and written when writable. The source must expose every name
        /// the destination has; at each call here both sides are the same Krypton type.
        /// </summary>
        private void CopyProperties<TSource, TDest>(TSource source, TDest destination)
        {
            var destProperties = destination.GetType().GetProperties();

            foreach (var destProperty in destProperties)
            {
                var srcProperty = source.GetType().GetProperty(destProperty.Name);
                var currValue = srcProperty.GetValue(source, null);

                if (destProperty.CanWrite)
                    destProperty.SetValue(destination, currValue, null);
            }
        }

        #endregion

        #region @@@ Buttons Enables/Disables

        private void SetButtonEnabled(string name, bool enabled)
        {
            var button = this.GetButtonByName(name);

            if (button == null)
                return;

            this.SetButtonEnabled(button, enabled);
            button = null;
        }

        /// <summary>
        /// Enabled is written only when it changes.
        /// </summary>
        private void SetButtonEnabled(KryptonButton button, bool enabled)
        {
            if (button.Enabled == enabled)
                return;

            button.Enabled = enabled;
        }

        /// <summary>
        /// Default only switches the back to a solid fill. Pastel sets a low-profile back and
        /// derives every border by ControlPaint.Light from the back it edges. It also gives
        /// disabled buttons a light-gray to gray back, and builds the tracking, default and focus
        /// backs by scaling saturation with SATTRACK, SATDEFAULT and SATFOCUS.
        /// </summary>
        private void SetButtonColorStyle(KryptonPalette palette, PWEnums.ButtonColorStyleType style)
        {
            switch (style)
            {
                case PWEnums.ButtonColorStyleType.Default:
                    palette.ButtonStyles.ButtonStandalone.StateCommon.Back.ColorStyle = PaletteColorStyle.Solid;
                    break;
                case PWEnums.ButtonColorStyleType.Pastel:
                    palette.ButtonStyles.ButtonStandalone.StateCommon.Back.ColorStyle = PaletteColorStyle.SolidVerticalLowProfile;
                    palette.ButtonStyles.ButtonStandalone.StateCommon.Border.Color1 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1);
                    palette.ButtonStyles.ButtonStandalone.StateCommon.Border.Color2 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2);

                    palette.ButtonStyles.ButtonStandalone.StateDisabled.Back.Color1 = Color.LightGray;
                    palette.ButtonStyles.ButtonStandalone.StateDisabled.Back.Color2 = Color.Gray;

                    palette.ButtonStyles.ButtonStandalone.StateDisabled.Border.Color1 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.StateDisabled.Back.Color1);
                    palette.ButtonStyles.ButtonStandalone.StateDisabled.Border.Color2 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.StateDisabled.Back.Color2);
                    
                    palette.ButtonStyles.ButtonStandalone.StateTracking.Back.Color1 = ColorPro.ModifySaturation(palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1, SATTRACK);
                    palette.ButtonStyles.ButtonStandalone.StateTracking.Back.Color2 = ColorPro.ModifySaturation(palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2, SATTRACK);

                    palette.ButtonStyles.ButtonStandalone.StateTracking.Border.Color1 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.StateTracking.Back.Color1);
                    palette.ButtonStyles.ButtonStandalone.StateTracking.Border.Color2 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.StateTracking.Back.Color2);

                    palette.ButtonStyles.ButtonStandalone.OverrideDefault.Back.Color1 = ColorPro.ModifySaturation(palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1, SATDEFAULT);
                    palette.ButtonStyles.ButtonStandalone.OverrideDefault.Back.Color2 = ColorPro.ModifySaturation(palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2, SATDEFAULT);

                    palette.ButtonStyles.ButtonStandalone.OverrideDefault.Border.Color1 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.OverrideDefault.Back.Color1);
                    palette.ButtonStyles.ButtonStandalone.OverrideDefault.Border.Color2 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.OverrideDefault.Back.Color2);

                    palette.ButtonStyles.ButtonStandalone.OverrideFocus.Back.Color1 = ColorPro.ModifySaturation(palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1, SATFOCUS);
                    palette.ButtonStyles.ButtonStandalone.OverrideFocus.Back.Color2 = ColorPro.ModifySaturation(palette.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2, SATFOCUS);

                    palette.ButtonStyles.ButtonStandalone.OverrideFocus.Border.Color1 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.OverrideFocus.Back.Color1);
                    palette.ButtonStyles.ButtonStandalone.OverrideFocus.Border.Color2 = ControlPaint.Light(palette.ButtonStyles.ButtonStandalone.OverrideFocus.Back.Color2);

                    break;
            }
        }

        #endregion

        #region @@@ Others

        private void SetToolTips()
        {
            this.mToolTips = new ToolTip();
        }

        #endregion

        #region @@@ Dispose

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // components holds what the designer created with it: pltStandard, pltLed and timer1.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region @@@ Utils

        /// <summary>
        /// Builds a new control of the source's runtime type through its parameterless constructor
        /// and copies every writable public instance property except WindowTarget by reading and
        /// writing its value; event subscriptions are not properties, so they are not carried over.
        /// </summary>
        private Control Clone(Control source)
        {
            //Setup Copy Operation...
            var properties = source.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public);
            //Create New Object To Copy...
            var copy = Activator.CreateInstance(source.GetType());
            //Assign each copy-able property type to be copied...
            foreach (PropertyInfo pInfo in properties)
            {
                if (pInfo.CanWrite)
                {
                    if (pInfo.Name != "WindowTarget")
                        pInfo.SetValue(copy, pInfo.GetValue(source, null), null);
                }
            }

            return (Control) copy;
        }

        #endregion
    }
}

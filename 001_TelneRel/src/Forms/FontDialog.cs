/*
 * A modal font picker built on a Krypton form: the caller sets Font, the dialog spreads it across
 * a family list, an effects checklist, a size list with numeric box and an optional line-spacing
 * list with numeric box, then shows a live preview. Every control change goes through
 * RefreshExample, which rebuilds the preview font from the current selections with SetFont.
 * Closing with OK, or pressing Apply, writes the built font into base.Font; Apply also raises
 * ApplyFont. The bSuspendLayout flag is shared by the search helpers and the ValueChanged handlers
 * so that writing a numeric box from code does not start the search again.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Text;

namespace TelneRel.Forms
{
    public class FontDialog : ComponentFactory.Krypton.Toolkit.KryptonForm
    {
        #region Propiedades
        
        /// <summary>
        /// Raised by cmdApply_Click after base.Font has been updated; FontDialog_Shown hides the
        /// Apply button when nothing is subscribed, so handlers must be attached before the form is
        /// shown.
        /// </summary>
        public event EventHandler ApplyFont;

        private bool _sizeVisible = true;
        [DefaultValue(true)]
        public bool SizeVisible
        {
            get { return (_sizeVisible); }
            // Each visibility change calls ResizeForm, which shows or hides the size column and
            // recomputes the form width.
            set
            {
                _sizeVisible = value;
                ResizeForm();
            }
        }

        private bool _lineSpacingVisible = false;
        [DefaultValue(false)]
        public bool LineSpacingVisible
        {
            get { return (_lineSpacingVisible); }
            set
            {
                _lineSpacingVisible = value;
                ResizeForm();
            }
        }

        /// <summary>
        /// The override lets the setter also load the new font into the dialog's controls.
        /// </summary>
        public override Font Font
        {
            get
            {
                return base.Font;
            }
            // A failed base assignment is swallowed, and InitFont still runs, so the controls then
            // reflect whatever font base.Font still holds.
            set
            {
                try
                {
                    base.Font = value;
                }
                catch
                {
                }
                InitFont();
            }
        }

        /// <summary>
        /// The getter reads the numeric box; the setter writes it and then lines the preset list up
        /// with it. NumericUpDown rejects values outside its 0 to 10 range with an exception.
        /// </summary>
        public double LineSpacing
        {
            get { return (double)nudLineSpacing.Value; }
            set
            {
                nudLineSpacing.Value = Convert.ToDecimal(value);
                this.SearchLineSpacing(value.ToString(), true);
            }
        }

        /// <summary>
        /// Both accessors go through lstFontFamily and return a neutral value while it is null; the
        /// text also becomes the preview label's text, so the setter refreshes the preview.
        /// </summary>
        public string ExampleText
        {
            get
            {
                if (lstFontFamily == null) return (string.Empty);
                return (lstFontFamily.ExampleText);
            }
            set
            {
                if (lstFontFamily == null) return;
                lstFontFamily.ExampleText = value;
                this.RefreshExample();
            }
        }

        public bool ExampleVisible
        {
            get
            {
                if (lstFontFamily == null) return (false);
                return lstFontFamily.ExampleVisible;
            }
            set
            {
                if (lstFontFamily == null) return;
                lstFontFamily.ExampleVisible = value;
                this.RefreshExample();
            }
        }

        /// <summary>
        /// Passed straight to lstFontFamily; unlike the example text it does not refresh the
        /// preview.
        /// </summary>
        public bool ImageVisible
        {
            get
            {
                if (lstFontFamily == null) return (false);
                return (lstFontFamily.ImageVisible);
            }
            set
            {
                if (lstFontFamily == null) return;
                lstFontFamily.ImageVisible = value;
            }
        }

        public Image Image
        {
            get
            {
                if (lstFontFamily == null) return (null);
                else
                    return (lstFontFamily.Image);
            }
            set
            {
                if (lstFontFamily == null) return;
                lstFontFamily.Image = value;
            }
        }

        #endregion

        #region Variables

        /// <summary>
        /// Set only while SearchSize or SearchLineSpacing writes a numeric box from code, so the
        /// matching ValueChanged handler returns early instead of searching again.
        /// </summary>
        private bool bSuspendLayout = false;

        #endregion

        #region Constructor y Dispose

        /// <summary>
        /// InitializeComponent must run first because every later step touches its controls.
        /// InitCheckList must add its four items before any font is applied, since CheckEffects and
        /// SetFont address them by index. The preview stays blank until the Font property is set.
        /// </summary>
        public FontDialog()
        {
            InitializeComponent();
            InitializeLanguage();

            InitCheckList();
            InitListSize();
            InitListLineSpacing();

            lblExample.Text = string.Empty;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Each Push pairs a text key with a lambda that writes Translator.Instance.T of that key
        /// into one control's caption.
        /// </summary>
        private void InitializeLanguage()
        {
            Translator.Instance.Push(txt => { lblSize.Values.Text = Translator.Instance.T(txt); }, "Size");
            Translator.Instance.Push(txt => { lblLineSpacing.Values.Text = Translator.Instance.T(txt); }, "Reduct");
            Translator.Instance.Push(txt => { lblStyleEffects.Values.Text = Translator.Instance.T(txt); }, "Style && Effects");
            Translator.Instance.Push(txt => { lblCharacterType.Values.Text = Translator.Instance.T(txt); }, "Character Type");
            Translator.Instance.Push(txt => { groupExample.Values.Heading = Translator.Instance.T(txt); }, "Example");
            Translator.Instance.Push(txt => { cmdApply.Values.Text = Translator.Instance.T(txt); }, "Apply");
            Translator.Instance.Push(txt => { cmdCancel.Values.Text = Translator.Instance.T(txt); }, "Cancel");
            Translator.Instance.Push(txt => { cmdOk.Values.Text = Translator.Instance.T(txt); }, "OK");
            Translator.Instance.Push(txt => { this.Text = Translator.Instance.T(txt); }, "Font Dialog");
        }

        /// <summary>
        /// Width is 390 plus 50 for each visible column, and the height stays 355. For example,
        /// both columns shown gives 490, size alone gives 440, and neither gives 390. Setting
        /// MinimumSize as well as Size stops the user from shrinking the form below that width.
        /// </summary>
        private void ResizeForm()
        {
            lblSize.Visible = _sizeVisible;
            lstSize.Visible = _sizeVisible;
            nudSize.Visible = _sizeVisible;

            lblLineSpacing.Visible = _lineSpacingVisible;
            lstLineSpacing.Visible = _lineSpacingVisible;
            nudLineSpacing.Visible = _lineSpacingVisible;

            int dWidth = 0;
            if (_sizeVisible) dWidth += 50;
            if (_lineSpacingVisible) dWidth += 50;

            // With size hidden, the line-spacing controls take the size column's left positions so
            // no empty gap is left.
            if (_lineSpacingVisible && !_sizeVisible)
            {
                lblLineSpacing.Left = lblSize.Left;
                lstLineSpacing.Left = lstSize.Left;
                nudLineSpacing.Left = nudSize.Left;
            }

            this.MinimumSize = new Size(390 + dWidth, 355);
            this.Size = new Size(390 + dWidth, 355);
            this.Invalidate();
        }

        /// <summary>
        /// The order Italic, Bold, Underline, Strikeout is what gives indices 0 to 3 their meaning
        /// in CheckEffects and SetFont.
        /// </summary>
        private void InitCheckList()
        {
            lstCheckEffects.Items.Clear();
            ComponentFactory.Krypton.Toolkit.KryptonListItem item = null;

            item = new ComponentFactory.Krypton.Toolkit.KryptonListItem(Translator.Instance.T("Italic"));
            lstCheckEffects.Items.Add(item);

            item = new ComponentFactory.Krypton.Toolkit.KryptonListItem(Translator.Instance.T("Bold"));
            lstCheckEffects.Items.Add(item);

            item = new ComponentFactory.Krypton.Toolkit.KryptonListItem(Translator.Instance.T("Underline"));
            lstCheckEffects.Items.Add(item);

            item = new ComponentFactory.Krypton.Toolkit.KryptonListItem(Translator.Instance.T("Strikeout"));
            lstCheckEffects.Items.Add(item);

            item = null;
        }

        /// <summary>
        /// Family is matched by prefix and size by exact text. For a 12 pt font, "12" is found at
        /// index 4; selecting it fires lstSize_SelectedIndexChanged, which sets nudSize and
        /// refreshes. A 9.75 pt font matches no preset, so nudSize takes 9.75 and the list
        /// selection is cleared.
        /// </summary>
        private void InitFont()
        {
            if (Font == null) return;
            string sFontFamily = Font.FontFamily.Name;
            SearchFont(sFontFamily, true);
            SearchSize(Font.Size.ToString(), true);
            CheckEffects();
            RefreshExample();
        }

        /// <summary>
        /// SearchSize matches these strings exactly against nudSize.Value.ToString(), so only
        /// whole-number sizes can select a preset.
        /// </summary>
        private void InitListSize()
        {
            lstSize.Items.Clear();

            lstSize.Items.Add("8");
            lstSize.Items.Add("9");
            lstSize.Items.Add("10");
            lstSize.Items.Add("11");
            lstSize.Items.Add("12");
            lstSize.Items.Add("14");
            lstSize.Items.Add("16");
            lstSize.Items.Add("18");
            lstSize.Items.Add("20");
            lstSize.Items.Add("22");
            lstSize.Items.Add("24");
            lstSize.Items.Add("26");
            lstSize.Items.Add("28");
            lstSize.Items.Add("36");
            lstSize.Items.Add("48");
            lstSize.Items.Add("72");

        }

        /// <summary>
        /// SearchLineSpacing matches these by prefix, and lstLineSpacing_SelectedIndexChanged
        /// parses them with the invariant culture, so the dot is always read as the decimal
        /// separator.
        /// </summary>
        private void InitListLineSpacing()
        {
            lstLineSpacing.Items.Clear();

            lstLineSpacing.Items.Add("0");
            lstLineSpacing.Items.Add("0.5");
            lstLineSpacing.Items.Add("0.6");
            lstLineSpacing.Items.Add("0.7");
            lstLineSpacing.Items.Add("0.8");
            lstLineSpacing.Items.Add("0.9");
            lstLineSpacing.Items.Add("1");
            lstLineSpacing.Items.Add("1.1");
            lstLineSpacing.Items.Add("1.2");
            lstLineSpacing.Items.Add("1.3");
            lstLineSpacing.Items.Add("1.4");
            lstLineSpacing.Items.Add("1.5");
            lstLineSpacing.Items.Add("2");
            lstLineSpacing.Items.Add("3");
            lstLineSpacing.Items.Add("4");
            lstLineSpacing.Items.Add("5");
            lstLineSpacing.Items.Add("6");
            lstLineSpacing.Items.Add("7");
            lstLineSpacing.Items.Add("8");
            lstLineSpacing.Items.Add("9");
            lstLineSpacing.Items.Add("10");
        }

        /// <summary>
        /// The Count check only guards an empty list; a non-empty list is assumed to hold all four
        /// effect items.
        /// </summary>
        private void CheckEffects()
        {
            if (Font == null) return;
            if (lstCheckEffects.Items.Count > 0)
            {
                lstCheckEffects.SetItemChecked(0, Font.Italic);
                lstCheckEffects.SetItemChecked(1, Font.Bold);
                lstCheckEffects.SetItemChecked(2, Font.Underline);
                lstCheckEffects.SetItemChecked(3, Font.Strikeout);
            }
        }

        /// <summary>
        /// The preview size is capped: when size + 5 reaches 85, meaning 80 or more, it becomes 80.
        /// For example, nudSize 999 previews at 80 while 72 stays 72. Any refresh marks the font as
        /// changed, so Apply is enabled.
        /// </summary>
        private void RefreshExample()
        {
            lblExample.Text = ExampleText;
            float size = Convert.ToSingle(nudSize.Value);
            if (size + 5 >= 85) size = 80;
            lblExample.StateCommon.ShortText.Font = SetFont(Font, size);
            lblExample.Invalidate();
            this.cmdApply.Enabled = true;
        }

        /// <summary>
        /// Returns null for a null defFont and defFont itself when no family is selected. Otherwise
        /// it ORs the checked effects into a style, so Bold plus Underline gives Bold|Underline,
        /// and builds a new font. If the Font constructor throws, for example when the family lacks
        /// that style, a clone of defFont is returned instead. The temporary clone is always
        /// disposed, and the result is a separate object.
        /// </summary>
        private Font SetFont(Font defFont, float sCustomSize)
        {
            Font retVal = null;
            if (defFont == null) return (retVal);
            if (lstFontFamily.SelectedIndex < 0) return (defFont);
            string sFontFamily = Convert.ToString(lstFontFamily.SelectedItem);
            FontStyle style = FontStyle.Regular;
            if (lstCheckEffects.GetItemChecked(0)) style = style | FontStyle.Italic;
            if (lstCheckEffects.GetItemChecked(1)) style = style | FontStyle.Bold;
            if (lstCheckEffects.GetItemChecked(2)) style = style | FontStyle.Underline;
            if (lstCheckEffects.GetItemChecked(3)) style = style | FontStyle.Strikeout;

            float size = sCustomSize;

            Font tempFont = null;
            try
            {
                tempFont = defFont.Clone() as Font;
            }
            catch
            {
                tempFont = null;
            }

            try
            {
                retVal = new Font(sFontFamily, size, style);
            }
            catch 
            {
                if (tempFont != null) retVal = tempFont.Clone() as Font;
            }

            if (tempFont != null) tempFont.Dispose();
            tempFont = null;

            return (retVal);
        }

        /// <summary>
        /// Uses the uncapped nudSize value, so OK and Apply can produce sizes above the preview's
        /// 80 pt cap.
        /// </summary>
        private Font SetFont(Font defFont)
        {
            return (SetFont(defFont, Convert.ToSingle(nudSize.Value)));
        }

        /// <summary>
        /// FindString matches by prefix, and a miss falls back to the first family. With bSelected
        /// false the list only scrolls, so typing "Ar" brings the first matching family into view
        /// without changing the selection.
        /// </summary>
        private void SearchFont(string sFontFamilyName, bool bSelected)
        {
            int index = lstFontFamily.FindString(sFontFamilyName, 0);
            if (index < 0) index = 0;
            lstFontFamily.TopIndex = index;
            if (bSelected) lstFontFamily.SelectedIndex = index;
        }

        private void SearchSize(string sSize, bool bSelected)
        {
            // FindStringExact matches the whole item, so a typed size that is not in the list
            // finds nothing and is kept as typed.
            int index = lstSize.FindStringExact(sSize, 0);
            // Not a preset: the flag keeps nudSize_ValueChanged from re-entering, and clearing the
            // list selection avoids showing a stale preset. Typing 13 leaves nudSize at 13 with
            // nothing selected. Convert.ToDecimal throws on text that is not a number.
            if (index < 0)
            {
                bSuspendLayout = true;
                nudSize.Value = Convert.ToDecimal(sSize);
                lstSize.SelectedIndex = -1;
                bSuspendLayout = false;
            }
            else
            {
                // Selecting the index fires lstSize_SelectedIndexChanged, which writes the numeric
                // box and refreshes the preview.
                lstSize.TopIndex = index;
                if (bSelected) lstSize.SelectedIndex = index;
            }
        }

        /// <summary>
        /// Same scheme as SearchSize but with a prefix match. "1.2" selects the 1.2 preset, while
        /// 2.5 matches nothing and is kept only in the numeric box.
        /// </summary>
        private void SearchLineSpacing(string sLine, bool bSelected)
        {
            int index = lstLineSpacing.FindString(sLine, 0);
            if (index < 0)
            {
                bSuspendLayout = true;
                nudLineSpacing.Value = Convert.ToDecimal(sLine);
                lstLineSpacing.SelectedIndex = -1;
                bSuspendLayout = false;
            }
            else
            {
                lstLineSpacing.TopIndex = index;
                if (bSelected) lstLineSpacing.SelectedIndex = index;
            }
        }

        #endregion

        #region Eventos

        /// <summary>
        /// Typing only scrolls the list; the selection, and so the preview, changes only when an
        /// item is picked.
        /// </summary>
        private void txtFontFamily_TextChanged(object sender, EventArgs e)
        {
            SearchFont(txtFontFamily.Text, false);
        }

        private void lstFontFamily_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstFontFamily.SelectedIndex < 0) return;
            // Writing the text box raises txtFontFamily_TextChanged, which just scrolls to the
            // item that is already selected.
            txtFontFamily.Text = Convert.ToString(lstFontFamily.SelectedItem);
            RefreshExample();
        }

        private void lstCheckEffects_SelectedIndexChanged(object sender, EventArgs e)
        {
            RefreshExample();
        }

        /// <summary>
        /// Returns early while a search helper is writing the box; otherwise it syncs the preset
        /// list and redraws the preview.
        /// </summary>
        private void nudSize_ValueChanged(object sender, EventArgs e)
        {
            if (bSuspendLayout) return;
            SearchSize(nudSize.Value.ToString(), true);
            RefreshExample();
        }

        private void lstSize_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstSize.SelectedIndex < 0) return;
            // This write triggers nudSize_ValueChanged, which searches and refreshes before this
            // handler refreshes again.
            nudSize.Value = Convert.ToDecimal(lstSize.SelectedItem);
            RefreshExample();
        }

        /// <summary>
        /// Line spacing is not part of the preview font, so there is no refresh here.
        /// </summary>
        private void nudLineSpacing_ValueChanged(object sender, EventArgs e)
        {
            if (bSuspendLayout) return;
            this.SearchLineSpacing(nudLineSpacing.Value.ToString(), true);
        }

        private void lstLineSpacing_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (lstLineSpacing.SelectedIndex < 0) return;
            if (lstLineSpacing.SelectedItem == null) return;
            decimal line = 1.0m;
            if (!decimal.TryParse(lstLineSpacing.SelectedItem.ToString(), System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out line)) return;
            this.nudLineSpacing.Value = line;
        }

        /// <summary>
        /// Only an OK close commits. base.Font is used so the override's InitFont does not run on a
        /// closing form; callers read Font after ShowDialog returns OK.
        /// </summary>
        private void FontDialog_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (this.DialogResult != System.Windows.Forms.DialogResult.OK) return;
            base.Font = SetFont(Font);
        }

        /// <summary>
        /// Apply starts disabled until a control change calls RefreshExample.
        /// </summary>
        private void FontDialog_Shown(object sender, EventArgs e)
        {
            cmdApply.Enabled = false;
            cmdApply.Visible = ApplyFont != null;
        }

        /// <summary>
        /// Disabled again until the next change, so the same font is not applied twice; base.Font
        /// is updated before subscribers are told.
        /// </summary>
        private void cmdApply_Click(object sender, EventArgs e)
        {
            cmdApply.Enabled = false;
            base.Font = SetFont(Font);
            if (ApplyFont != null) ApplyFont(this, e);
        }

        /// <summary>
        /// Enlarges only the preview by 5 pt, keeping unit, charset and vertical flag. 78 becomes
        /// 83, but 80 is blocked because 85 would reach the limit. nudSize is untouched, so the
        /// next refresh restores the chosen size.
        /// </summary>
        private void kplus_Click(object sender, EventArgs e)
        {
            Font temp = lblExample.StateCommon.ShortText.Font;
            if (temp.Size + 5 >= 85) return;
            lblExample.StateCommon.ShortText.Font = new Font(temp.FontFamily, temp.Size + 5, temp.Style, temp.Unit, temp.GdiCharSet, temp.GdiVerticalFont);
            lblExample.Invalidate();
            temp = null;
        }

        /// <summary>
        /// Shrinks the preview by 5 pt unless the result would be 2 or less: 8 becomes 3, but 7
        /// stays.
        /// </summary>
        private void kminus_Click(object sender, EventArgs e)
        {
            Font temp = lblExample.StateCommon.ShortText.Font;
            if (temp.Size - 5 <= 2 ) return;
            lblExample.StateCommon.ShortText.Font = new Font(temp.FontFamily, temp.Size - 5, temp.Style, temp.Unit, temp.GdiCharSet, temp.GdiVerticalFont);
            lblExample.Invalidate();
            temp = null;
        }

        #endregion

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Limits set here: nudSize runs from 2 to 999 and starts at 2, and nudLineSpacing runs
        /// from 0 to 10 with one decimal place and starts at 1. The OK and Cancel buttons carry
        /// DialogResult values, which close the modal form and decide whether FontDialog_FormClosed
        /// commits the font.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlFontDialog = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.nudLineSpacing = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblLineSpacing = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lstLineSpacing = new ComponentFactory.Krypton.Toolkit.KryptonListBox();
            this.cmdApply = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.nudSize = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblSize = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblStyleEffects = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblCharacterType = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.groupExample = new ComponentFactory.Krypton.Toolkit.KryptonGroupBox();
            this.kminus = new global::TelneRel.Forms.Controls.ScrollButton();
            this.kplus = new global::TelneRel.Forms.Controls.ScrollButton();
            this.lblExample = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lstSize = new ComponentFactory.Krypton.Toolkit.KryptonListBox();
            this.lstCheckEffects = new ComponentFactory.Krypton.Toolkit.KryptonCheckedListBox();
            this.cmdCancel = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.txtFontFamily = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.cmdOk = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lstFontFamily = new global::TelneRel.Controls.FontSkinListBox();
            ((System.ComponentModel.ISupportInitialize)(this.pnlFontDialog)).BeginInit();
            this.pnlFontDialog.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupExample)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupExample.Panel)).BeginInit();
            this.groupExample.Panel.SuspendLayout();
            this.groupExample.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlFontDialog
            // 
            this.pnlFontDialog.Controls.Add(this.nudLineSpacing);
            this.pnlFontDialog.Controls.Add(this.lblLineSpacing);
            this.pnlFontDialog.Controls.Add(this.lstLineSpacing);
            this.pnlFontDialog.Controls.Add(this.cmdApply);
            this.pnlFontDialog.Controls.Add(this.nudSize);
            this.pnlFontDialog.Controls.Add(this.lblSize);
            this.pnlFontDialog.Controls.Add(this.lblStyleEffects);
            this.pnlFontDialog.Controls.Add(this.lblCharacterType);
            this.pnlFontDialog.Controls.Add(this.groupExample);
            this.pnlFontDialog.Controls.Add(this.lstSize);
            this.pnlFontDialog.Controls.Add(this.lstCheckEffects);
            this.pnlFontDialog.Controls.Add(this.cmdCancel);
            this.pnlFontDialog.Controls.Add(this.txtFontFamily);
            this.pnlFontDialog.Controls.Add(this.cmdOk);
            this.pnlFontDialog.Controls.Add(this.lstFontFamily);
            this.pnlFontDialog.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlFontDialog.Location = new System.Drawing.Point(0, 0);
            this.pnlFontDialog.Name = "pnlFontDialog";
            this.pnlFontDialog.Size = new System.Drawing.Size(484, 327);
            this.pnlFontDialog.TabIndex = 0;
            // 
            // nudLineSpacing
            // 
            this.nudLineSpacing.DecimalPlaces = 1;
            this.nudLineSpacing.Location = new System.Drawing.Point(429, 24);
            this.nudLineSpacing.Maximum = new decimal(new int[] { 10, 0, 0, 0 });
            this.nudLineSpacing.Name = "nudLineSpacing";
            this.nudLineSpacing.Size = new System.Drawing.Size(47, 22);
            this.nudLineSpacing.TabIndex = 15;
            this.nudLineSpacing.Value = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudLineSpacing.ValueChanged += new System.EventHandler(this.nudLineSpacing_ValueChanged);
            // 
            // lblLineSpacing
            // 
            this.lblLineSpacing.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblLineSpacing.Location = new System.Drawing.Point(428, 3);
            this.lblLineSpacing.Name = "lblLineSpacing";
            this.lblLineSpacing.Size = new System.Drawing.Size(49, 20);
            this.lblLineSpacing.TabIndex = 14;
            this.lblLineSpacing.Values.Text = "Reduct";
            // 
            // lstLineSpacing
            // 
            this.lstLineSpacing.Location = new System.Drawing.Point(429, 45);
            this.lstLineSpacing.Name = "lstLineSpacing";
            this.lstLineSpacing.Size = new System.Drawing.Size(47, 85);
            this.lstLineSpacing.TabIndex = 13;
            this.lstLineSpacing.SelectedIndexChanged += new System.EventHandler(this.lstLineSpacing_SelectedIndexChanged);
            // 
            // cmdApply
            // 
            this.cmdApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdApply.Location = new System.Drawing.Point(421, 142);
            this.cmdApply.Name = "cmdApply";
            this.cmdApply.Size = new System.Drawing.Size(57, 40);
            this.cmdApply.StateCommon.Content.Image.ImageV = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdApply.TabIndex = 12;
            this.cmdApply.Values.Image = global::TelneRel.Properties.Resources.button_ok;
            this.cmdApply.Values.Text = "Apply";
            this.cmdApply.Click += new System.EventHandler(this.cmdApply_Click);
            // 
            // nudSize
            // 
            this.nudSize.Location = new System.Drawing.Point(379, 24);
            this.nudSize.Maximum = new decimal(new int[] { 999, 0, 0, 0 });
            this.nudSize.Minimum = new decimal(new int[] { 2, 0, 0, 0 });
            this.nudSize.Name = "nudSize";
            this.nudSize.Size = new System.Drawing.Size(47, 22);
            this.nudSize.TabIndex = 11;
            this.nudSize.Value = new decimal(new int[] { 2, 0, 0, 0 });
            this.nudSize.ValueChanged += new System.EventHandler(this.nudSize_ValueChanged);
            // 
            // lblSize
            // 
            this.lblSize.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblSize.Location = new System.Drawing.Point(378, 3);
            this.lblSize.Name = "lblSize";
            this.lblSize.Size = new System.Drawing.Size(32, 20);
            this.lblSize.TabIndex = 10;
            this.lblSize.Values.Text = "Size";
            // 
            // lblStyleEffects
            // 
            this.lblStyleEffects.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblStyleEffects.Location = new System.Drawing.Point(255, 3);
            this.lblStyleEffects.Name = "lblStyleEffects";
            this.lblStyleEffects.Size = new System.Drawing.Size(89, 20);
            this.lblStyleEffects.TabIndex = 9;
            this.lblStyleEffects.Values.Text = "Style && Effects";
            // 
            // lblCharacterType
            // 
            this.lblCharacterType.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblCharacterType.Location = new System.Drawing.Point(2, 3);
            this.lblCharacterType.Name = "lblCharacterType";
            this.lblCharacterType.Size = new System.Drawing.Size(92, 20);
            this.lblCharacterType.TabIndex = 8;
            this.lblCharacterType.Values.Text = "Character Type";
            // 
            // groupExample
            // 
            this.groupExample.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupExample.Location = new System.Drawing.Point(3, 132);
            this.groupExample.Name = "groupExample";
            // 
            // groupExample.Panel
            // 
            this.groupExample.Panel.Controls.Add(this.kminus);
            this.groupExample.Panel.Controls.Add(this.kplus);
            this.groupExample.Panel.Controls.Add(this.lblExample);
            this.groupExample.Size = new System.Drawing.Size(412, 192);
            this.groupExample.TabIndex = 7;
            this.groupExample.Values.Heading = "Example";
            // 
            // kminus
            // 
            this.kminus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.kminus.BackColor = System.Drawing.Color.Transparent;
            this.kminus.ButtonStyle = global::TelneRel.Forms.Controls.ScrollButton.ButtonStyles.Minus;
            this.kminus.EventFireRate = 101;
            this.kminus.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kminus.Location = new System.Drawing.Point(389, 3);
            this.kminus.Name = "kminus";
            this.kminus.Orientation = ComponentFactory.Krypton.Toolkit.VisualOrientation.Top;
            this.kminus.Rounding = 8;
            this.kminus.Size = new System.Drawing.Size(16, 16);
            this.kminus.TabIndex = 13;
            this.kminus.VisualLook = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.ButtonStandalone;
            this.kminus.Click += new System.EventHandler(this.kminus_Click);
            // 
            // kplus
            // 
            this.kplus.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.kplus.BackColor = System.Drawing.Color.Transparent;
            this.kplus.ButtonStyle = global::TelneRel.Forms.Controls.ScrollButton.ButtonStyles.Plus;
            this.kplus.EventFireRate = 101;
            this.kplus.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.kplus.Location = new System.Drawing.Point(370, 3);
            this.kplus.Name = "kplus";
            this.kplus.Orientation = ComponentFactory.Krypton.Toolkit.VisualOrientation.Top;
            this.kplus.Rounding = 8;
            this.kplus.Size = new System.Drawing.Size(16, 16);
            this.kplus.TabIndex = 12;
            this.kplus.VisualLook = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.ButtonStandalone;
            this.kplus.Click += new System.EventHandler(this.kplus_Click);
            // 
            // lblExample
            // 
            this.lblExample.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblExample.AutoSize = false;
            this.lblExample.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblExample.Location = new System.Drawing.Point(3, 3);
            this.lblExample.Name = "lblExample";
            this.lblExample.Size = new System.Drawing.Size(402, 162);
            this.lblExample.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblExample.StateCommon.ShortText.TextV = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblExample.TabIndex = 9;
            this.lblExample.Values.Text = "...";
            // 
            // lstSize
            // 
            this.lstSize.Location = new System.Drawing.Point(379, 45);
            this.lstSize.Name = "lstSize";
            this.lstSize.Size = new System.Drawing.Size(47, 85);
            this.lstSize.TabIndex = 5;
            this.lstSize.SelectedIndexChanged += new System.EventHandler(this.lstSize_SelectedIndexChanged);
            // 
            // lstCheckEffects
            // 
            this.lstCheckEffects.CheckOnClick = true;
            this.lstCheckEffects.Location = new System.Drawing.Point(256, 24);
            this.lstCheckEffects.Name = "lstCheckEffects";
            this.lstCheckEffects.Size = new System.Drawing.Size(120, 106);
            this.lstCheckEffects.TabIndex = 4;
            this.lstCheckEffects.SelectedIndexChanged += new System.EventHandler(this.lstCheckEffects_SelectedIndexChanged);
            // 
            // cmdCancel
            // 
            this.cmdCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmdCancel.Location = new System.Drawing.Point(421, 284);
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.Size = new System.Drawing.Size(57, 40);
            this.cmdCancel.StateCommon.Content.Image.ImageV = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdCancel.TabIndex = 3;
            this.cmdCancel.Values.Image = global::TelneRel.Properties.Resources.button_cancel;
            this.cmdCancel.Values.Text = "Cancel";
            // 
            // txtFontFamily
            // 
            this.txtFontFamily.Location = new System.Drawing.Point(3, 24);
            this.txtFontFamily.Name = "txtFontFamily";
            this.txtFontFamily.Size = new System.Drawing.Size(250, 23);
            this.txtFontFamily.TabIndex = 2;
            this.txtFontFamily.TextChanged += new System.EventHandler(this.txtFontFamily_TextChanged);
            // 
            // cmdOk
            // 
            this.cmdOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.cmdOk.Location = new System.Drawing.Point(421, 241);
            this.cmdOk.Name = "cmdOk";
            this.cmdOk.Size = new System.Drawing.Size(57, 40);
            this.cmdOk.StateCommon.Content.Image.ImageV = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdOk.TabIndex = 1;
            this.cmdOk.Values.Image = global::TelneRel.Properties.Resources.button_ok;
            this.cmdOk.Values.Text = "OK";
            // 
            // lstFontFamily
            // 
            this.lstFontFamily.ExampleText = "123Taltavio";
            this.lstFontFamily.ExampleVisible = true;
            this.lstFontFamily.Image = null;
            this.lstFontFamily.ImageVisible = true;
            this.lstFontFamily.Location = new System.Drawing.Point(3, 45);
            this.lstFontFamily.Name = "lstFontFamily";
            this.lstFontFamily.Size = new System.Drawing.Size(250, 85);
            this.lstFontFamily.TabIndex = 0;
            this.lstFontFamily.SelectedIndexChanged += new System.EventHandler(this.lstFontFamily_SelectedIndexChanged);
            // 
            // FontDialog
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(484, 327);
            this.Controls.Add(this.pnlFontDialog);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(455, 355);
            this.Name = "FontDialog";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Font Dialog";
            this.TopMost = true;
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FontDialog_FormClosed);
            this.Shown += new System.EventHandler(this.FontDialog_Shown);
            ((System.ComponentModel.ISupportInitialize)(this.pnlFontDialog)).EndInit();
            this.pnlFontDialog.ResumeLayout(false);
            this.pnlFontDialog.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupExample.Panel)).EndInit();
            this.groupExample.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupExample)).EndInit();
            this.groupExample.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlFontDialog;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtFontFamily;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdOk;
        /// <summary>
        /// Holds the family names; it also backs the ExampleText, ExampleVisible, ImageVisible and
        /// Image properties.
        /// </summary>
        private global::TelneRel.Controls.FontSkinListBox lstFontFamily;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdCancel;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckedListBox lstCheckEffects;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblSize;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblStyleEffects;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblCharacterType;
        private ComponentFactory.Krypton.Toolkit.KryptonGroupBox groupExample;
        private ComponentFactory.Krypton.Toolkit.KryptonListBox lstSize;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblExample;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudSize;
        internal global::TelneRel.Forms.Controls.ScrollButton kplus;
        internal global::TelneRel.Forms.Controls.ScrollButton kminus;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdApply;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudLineSpacing;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblLineSpacing;
        private ComponentFactory.Krypton.Toolkit.KryptonListBox lstLineSpacing;

        #endregion

    }
}

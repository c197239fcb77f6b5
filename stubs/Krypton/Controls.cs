// Stands in for the Krypton toolkit: labels, buttons, check and radio boxes and the form, on their Windows Forms bases.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    public class KryptonLabel : Label
    {
        public KryptonLabel()
        {
            Values = new ContentValues(this);
            AutoSize = true;
            ImageAlign = ContentAlignment.MiddleLeft;
        }

        public LabelStyle LabelStyle { get; set; } = LabelStyle.NormalControl;
        public ContentValues Values { get; }
        public PaletteContent StateCommon { get; } = new PaletteContent();
        public PaletteContent StateNormal { get; } = new PaletteContent();

        protected virtual void OnPaletteChanged(EventArgs e) { Invalidate(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            // The short text is drawn in the font and colour set on StateCommon, when there are.
            PaletteContentText text = StateCommon.ShortText;
            if (text.Font != null && !text.Font.Equals(Font)) Font = text.Font;
            if (!text.Color1.IsEmpty && text.Color1 != ForeColor) ForeColor = text.Color1;
            base.OnPaint(e);
            if (Values.ExtraText.Length > 0)
                TextRenderer.DrawText(e.Graphics, Values.ExtraText, Font, new Rectangle(ExtraTextLeft(), 0, Width, Height), ForeColor, TextFormatFlags.VerticalCenter);
        }

        private int ExtraTextLeft()
        {
            return Padding.Left + (Image == null ? 0 : Image.Width) + TextRenderer.MeasureText(Text, Font).Width + 2;
        }

        internal void ExtraTextChanged()
        {
            if (AutoSize) Size = GetPreferredSize(Size.Empty);
            Invalidate();
        }

        public override Size GetPreferredSize(Size proposedSize)
        {
            Size size = base.GetPreferredSize(proposedSize);
            if (Values != null && Values.ExtraText.Length > 0)
                size.Width = ExtraTextLeft() + TextRenderer.MeasureText(Values.ExtraText, Font).Width;
            return size;
        }
    }

    public class KryptonLinkLabel : KryptonLabel
    {
        public KryptonLinkLabel()
        {
            ForeColor = SystemColors.HotTrack;
            Cursor = Cursors.Hand;
        }

        public event EventHandler LinkClicked;

        public PaletteContent OverrideFocus { get; } = new PaletteContent();
        public PaletteContent OverrideNotVisited { get; } = new PaletteContent();
        public PaletteContent OverridePressed { get; } = new PaletteContent();
        public PaletteContent OverrideVisited { get; } = new PaletteContent();

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            OnLinkClicked(new LinkClickedEventArgs(Text));
        }

        protected virtual void OnLinkClicked(LinkClickedEventArgs e)
        {
            LinkClicked?.Invoke(this, e);
        }
    }

    public class KryptonWrapLabel : Label
    {
        public LabelStyle LabelStyle { get; set; } = LabelStyle.NormalControl;
    }

    public class KryptonButton : Button
    {
        public KryptonButton()
        {
            Values = new ButtonValues(this);
            TextImageRelation = TextImageRelation.ImageBeforeText;
            UseVisualStyleBackColor = true;
        }

        public ButtonStyle ButtonStyle { get; set; } = ButtonStyle.Standalone;
        public ButtonValues Values { get; }
        public PaletteTriple StateCommon { get; } = new PaletteTriple();
        public PaletteTriple StateNormal { get; } = new PaletteTriple();
        public PaletteTriple StateDisabled { get; } = new PaletteTriple();
        public PaletteTriple StateTracking { get; } = new PaletteTriple();
        public PaletteTriple OverrideDefault { get; } = new PaletteTriple();
        public PaletteTriple OverrideFocus { get; } = new PaletteTriple();
        public IPalette Palette { get; set; }
        public PaletteMode PaletteMode { get; set; } = PaletteMode.Global;
        public VisualOrientation Orientation { get; set; } = VisualOrientation.Top;

        /// <summary>The global palette's colour for the button's style, where it sets one.</summary>
        public override Color BackColor
        {
            get
            {
                Color style = KryptonPalette.GlobalStyleBack(ButtonStyle == ButtonStyle.Alternate ? PaletteBackStyle.ButtonAlternate : PaletteBackStyle.ButtonStandalone);
                return style.IsEmpty ? base.BackColor : style;
            }
            set { base.BackColor = value; }
        }

        protected virtual void OnGlobalPaletteChanged(object sender, EventArgs e) { Invalidate(); }
        protected virtual void OnPaletteChanged(EventArgs e) { Invalidate(); }
    }

    /// <summary>A button that stays down while Checked; a click toggles it.</summary>
    public class KryptonCheckButton : KryptonButton
    {
        private bool _checked;

        public event EventHandler CheckedChanged;

        [DefaultValue(false)]
        public bool Checked
        {
            get { return _checked; }
            set
            {
                if (_checked == value) return;
                CancelEventArgs cancel = new CancelEventArgs();
                OnCheckedChanging(cancel);
                if (cancel.Cancel) return;
                _checked = value;
                BackColor = value ? SystemColors.ControlDark : SystemColors.Control;
                UseVisualStyleBackColor = !value;
                OnCheckedChanged(EventArgs.Empty);
            }
        }

        protected override void OnClick(EventArgs e)
        {
            Checked = !Checked;
            base.OnClick(e);
        }

        protected virtual void OnCheckedChanging(CancelEventArgs e) { }

        protected virtual void OnCheckedChanged(EventArgs e)
        {
            Invalidate();
            CheckedChanged?.Invoke(this, e);
        }
    }

    public class KryptonCheckBox : CheckBox
    {
        public KryptonCheckBox() { Values = new ContentValues(this); AutoSize = true; }
        public LabelStyle LabelStyle { get; set; } = LabelStyle.NormalControl;
        public ContentValues Values { get; }
        public PaletteContent StateCommon { get; } = new PaletteContent();
    }

    public class KryptonRadioButton : RadioButton
    {
        public KryptonRadioButton() { Values = new ContentValues(this); AutoSize = true; }
        public LabelStyle LabelStyle { get; set; } = LabelStyle.NormalControl;
        public ContentValues Values { get; }
        public PaletteContent StateCommon { get; } = new PaletteContent();
    }

    public class KryptonForm : Form
    {
        public string TextExtra { get; set; } = string.Empty;
    }
}

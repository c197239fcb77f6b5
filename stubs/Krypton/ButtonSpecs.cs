// Stands in for the Krypton toolkit: button specs, the small buttons that text boxes, combo boxes and header groups
// carry on their right-hand side. Each one is shown as a small Windows Forms button.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    public abstract class ButtonSpec : Component
    {
        private string _text = string.Empty;
        private Image _image;
        private bool _visible = true;
        private ButtonEnabled _enabled = ButtonEnabled.Container;
        internal SpecView View;

        public event EventHandler Click;

        public string Text { get { return _text; } set { _text = value ?? string.Empty; Update(); } }
        public Image Image { get { return _image; } set { _image = value; Update(); } }
        public bool Visible { get { return _visible; } set { _visible = value; Update(); } }
        public ButtonEnabled Enabled { get { return _enabled; } set { _enabled = value; Update(); } }
        public PaletteButtonStyle Style { get; set; }
        public PaletteButtonSpecStyle Type { get; set; }
        public ButtonCheckState Checked { get; set; } = ButtonCheckState.NotCheckButton;
        public string UniqueName { get; set; } = Guid.NewGuid().ToString();
        public LabelStyle ToolTipStyle { get; set; }
        public string ToolTipTitle { get; set; } = string.Empty;
        public string ToolTipBody { get; set; } = string.Empty;

        public void PerformClick() { Click?.Invoke(this, EventArgs.Empty); }

        internal string Caption()
        {
            if (_text.Length > 0 || _image != null) return _text;
            switch (Type)
            {
                case PaletteButtonSpecStyle.DropDown: return "\u25BC";
                case PaletteButtonSpecStyle.FormMaximise: return "\u25A1";
                default: return "...";
            }
        }

        internal void Update()
        {
            if (View == null) return;
            View.Text = Caption();
            View.Image = _image;
            View.Visible = _visible;
            View.Enabled = _enabled != ButtonEnabled.False;
        }
    }

    public class ButtonSpecAny : ButtonSpec { }

    public class ButtonSpecHeaderGroup : ButtonSpec { }

    /// <summary>
    /// The button specs of one control: adding a spec puts its button on the control's right end
    /// (a header group's, in its heading bar).
    /// </summary>
    public class ButtonSpecCollection<T> : Collection<T> where T : ButtonSpec
    {
        private readonly Control _owner;
        private readonly Func<Rectangle> _strip;

        /// <param name="strip">Where the buttons go in the owner's client area; null for all of it.</param>
        public ButtonSpecCollection(Control owner, Func<Rectangle> strip = null)
        {
            _owner = owner;
            _strip = strip ?? (() => Rectangle.Inflate(owner.ClientRectangle, -1, -1));
            owner.Resize += (s, e) => Layout();
        }

        public void AddRange(T[] specs)
        {
            foreach (T spec in specs) Add(spec);
        }

        protected override void InsertItem(int index, T item)
        {
            base.InsertItem(index, item);
            item.View = new SpecView();
            item.View.Click += (s, e) => item.PerformClick();
            item.Update();
            _owner.Controls.Add(item.View);
            Layout();
        }

        protected override void RemoveItem(int index)
        {
            T item = this[index];
            if (item.View != null) _owner.Controls.Remove(item.View);
            item.View = null;
            base.RemoveItem(index);
        }

        /// <summary>Lines the buttons up from the right end of their strip.</summary>
        internal void Layout()
        {
            Rectangle strip = _strip();
            int right = strip.Right;
            for (int i = Count - 1; i >= 0; i--)
            {
                SpecView view = this[i].View;
                if (view == null || !view.Visible) continue;
                int size = Math.Max(12, strip.Height);
                int width = Math.Max(size, TextRenderer.MeasureText(view.Text, view.Font).Width + 6);
                view.Bounds = new Rectangle(right - width, strip.Y + (strip.Height - size) / 2, width, size);
                view.BringToFront();
                right -= width + 1;
            }
        }
    }

    /// <summary>The small button that shows a spec: its caption or image in a raised frame.</summary>
    internal class SpecView : Control
    {
        public SpecView()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
            Cursor = Cursors.Default;
        }

        public Image Image { get; set; }

        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(SystemColors.Control);
            ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, Border3DStyle.Raised);
            if (Image != null)
                e.Graphics.DrawImage(Image, new Rectangle((Width - Image.Width) / 2, (Height - Image.Height) / 2, Image.Width, Image.Height));
            else
                TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, Enabled ? SystemColors.ControlText : SystemColors.GrayText,
                    TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.NoPadding);
        }
    }
}

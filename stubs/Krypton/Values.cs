// Stands in for the Krypton toolkit: the Values objects of labels, buttons and headers.
// Text and Image are the owning control's own, so Values.Text and Text always agree.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    public class ContentValues
    {
        private readonly Control _owner;
        private Image _image;

        public ContentValues(Control owner) { _owner = owner; }

        public string Text { get { return _owner.Text; } set { _owner.Text = value; } }

        private string _extraText = string.Empty;

        /// <summary>A label draws it after its text.</summary>
        public string ExtraText
        {
            get { return _extraText; }
            set
            {
                _extraText = value ?? string.Empty;
                if (_owner is KryptonLabel label) label.ExtraTextChanged();
            }
        }

        public Image Image
        {
            get { return _image; }
            set
            {
                _image = value;
                if (_owner is Label label) label.Image = value;
                else if (_owner is ButtonBase button) button.Image = value;
                else _owner.Invalidate();
            }
        }

        public Color ImageTransparentColor { get; set; } = Color.Empty;
    }

    public class ButtonImageStates
    {
        public Image ImagePressed { get; set; }
        public Image ImageTracking { get; set; }
    }

    public class ButtonValues : ContentValues
    {
        public ButtonValues(Control owner) : base(owner) { }
        public ButtonImageStates ImageStates { get; } = new ButtonImageStates();
    }

    /// <summary>Heading, description and image of a header or group: the owner repaints when one changes.</summary>
    public class HeaderValues
    {
        private readonly Control _owner;
        private string _heading, _description;
        private Image _image;

        public HeaderValues(Control owner, string heading) { _owner = owner; _heading = heading; _description = string.Empty; }

        public string Heading { get { return _heading; } set { _heading = value; Changed(); } }
        public string Description { get { return _description; } set { _description = value; Changed(); } }
        public Image Image { get { return _image; } set { _image = value; Changed(); } }

        private void Changed()
        {
            _owner.PerformLayout();
            _owner.Invalidate();
        }
    }

    /// <summary>Draws a heading bar: image, heading and, in a smaller font, the description.</summary>
    internal static class HeadingPainter
    {
        public static int Height(Control owner) { return owner.Font.Height + 8; }

        public static void Paint(Graphics g, Rectangle bar, HeaderValues values, Font font, bool secondary)
        {
            using (Brush back = new SolidBrush(secondary ? SystemColors.ControlLight : SystemColors.ControlDark))
                g.FillRectangle(back, bar);
            int x = bar.X + 4;
            if (values.Image != null)
            {
                int size = Math.Min(values.Image.Height, bar.Height - 2);
                g.DrawImage(values.Image, new Rectangle(x, bar.Y + (bar.Height - size) / 2, size, size));
                x += size + 4;
            }
            Color fore = secondary ? SystemColors.ControlText : SystemColors.HighlightText;
            Rectangle textBox = new Rectangle(x, bar.Y, Math.Max(0, bar.Right - x - 4), bar.Height);
            TextRenderer.DrawText(g, values.Heading ?? string.Empty, font, textBox, fore,
                TextFormatFlags.Left | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            if (!string.IsNullOrEmpty(values.Description))
                TextRenderer.DrawText(g, values.Description, font, textBox, fore,
                    TextFormatFlags.Right | TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
        }
    }
}

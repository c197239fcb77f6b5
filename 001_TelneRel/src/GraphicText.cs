using System.Drawing;
using System.Drawing.Drawing2D;
using TelneRel.Properties;

namespace TelneRel
{
    /// <summary>
    /// Text drawn as a filled outline: a gradient fill, an optional border and an optional shadow.
    /// </summary>
    public class GraphicText
    {
        public class FillStyle
        {
            public ColorBlendItemsProperty BlendColors { get; set; } = new ColorBlendItemsProperty(new[] { Color.White, Color.White }, new[] { 0f, 1f });
        }

        public class BorderStyle
        {
            public ColorBlendItemsProperty BlendColors { get; set; } = new ColorBlendItemsProperty(new[] { Color.Black, Color.Black }, new[] { 0f, 1f });
            public float Size { get; set; } = 1f;
            public bool Visible { get; set; } = true;
        }

        public class ShadowStyle
        {
            public bool Visible { get; set; } = true;
            public Color Color { get; set; } = Color.FromArgb(128, Color.Black);
            public Point Offset { get; set; } = new Point(2, 2);
        }

        public Font Font { get; set; } = new Font(FontFamily.GenericSansSerif, 12f);
        public FillStyle Fill { get; } = new FillStyle();
        public BorderStyle Border { get; } = new BorderStyle();
        public ShadowStyle Shadow { get; } = new ShadowStyle();

        public void Draw(Graphics g, string text, Rectangle rect, StringFormat format)
        {
            Draw(g, text, Font, rect, format);
        }

        public void Draw(Graphics g, string text, Font font, Rectangle rect, StringFormat format)
        {
            if (string.IsNullOrEmpty(text) || rect.Width <= 0 || rect.Height <= 0) return;
            SmoothingMode old = g.SmoothingMode;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            using (GraphicsPath path = new GraphicsPath())
            {
                float emSize = g.DpiY * font.SizeInPoints / 72f;
                path.AddString(text, font.FontFamily, (int)font.Style, emSize, rect, format);
                if (Shadow.Visible)
                {
                    using (GraphicsPath shadow = (GraphicsPath)path.Clone())
                    using (Matrix m = new Matrix())
                    using (Brush b = new SolidBrush(Shadow.Color))
                    {
                        m.Translate(Shadow.Offset.X, Shadow.Offset.Y);
                        shadow.Transform(m);
                        g.FillPath(b, shadow);
                    }
                }
                using (Brush fill = GradientBrush(Fill.BlendColors, rect))
                    g.FillPath(fill, path);
                if (Border.Visible && Border.Size > 0)
                    using (Brush border = GradientBrush(Border.BlendColors, rect))
                    using (Pen pen = new Pen(border, Border.Size) { LineJoin = LineJoin.Round })
                        g.DrawPath(pen, path);
            }
            g.SmoothingMode = old;
        }

        private static Brush GradientBrush(ColorBlendItemsProperty blend, Rectangle rect)
        {
            LinearGradientBrush brush = new LinearGradientBrush(rect, Color.Black, Color.Black, LinearGradientMode.Vertical);
            brush.InterpolationColors = blend.GetColorBlend();
            return brush;
        }
    }
}

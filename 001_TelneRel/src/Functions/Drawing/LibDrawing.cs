using System.Drawing;

namespace TelneRel.Functions.Drawing
{
    /// <summary>
    /// Drawing helpers.
    /// </summary>
    public static class LibDrawing
    {
        /// <summary>A square bitmap of the given side filled with the colour, framed in grey.</summary>
        public static Image CreateRectangleBitmapFromColor(Color color, int size)
        {
            Bitmap bmp = new Bitmap(size, size);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                using (Brush b = new SolidBrush(color)) g.FillRectangle(b, 0, 0, size, size);
                g.DrawRectangle(Pens.Gray, 0, 0, size - 1, size - 1);
            }
            return bmp;
        }

        /// <summary>The font of the given family and style whose size lets the text fit the area.</summary>
        public static Font GetFixedFont(ref Graphics g, string text, Size area, Font font)
        {
            float size = font.Size;
            SizeF measured = g.MeasureString(text ?? string.Empty, font);
            if (measured.Width <= 0 || measured.Height <= 0) return font;
            float scale = System.Math.Min(area.Width / measured.Width, area.Height / measured.Height);
            float fitted = System.Math.Max(1f, size * scale);
            return new Font(font.FontFamily, fitted, font.Style, font.Unit);
        }
    }
}

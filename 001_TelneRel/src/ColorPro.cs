using System;
using System.Drawing;

namespace TelneRel
{
    /// <summary>
    /// Colour changes in hue, saturation and brightness (HSL).
    /// </summary>
    public static class ColorPro
    {
        /// <summary>The colour with its brightness (HSL lightness) set to the value, from 0 to 1.</summary>
        public static Color SetBrightness(Color c, double brightness)
        {
            return FromHsl(c.A, c.GetHue(), c.GetSaturation(), Clamp(brightness));
        }

        /// <summary>The colour with its brightness multiplied by the factor.</summary>
        public static Color ModifyBrightness(Color c, double factor)
        {
            return FromHsl(c.A, c.GetHue(), c.GetSaturation(), Clamp(c.GetBrightness() * factor));
        }

        /// <summary>The colour with its saturation multiplied by the factor.</summary>
        public static Color ModifySaturation(Color c, double factor)
        {
            return FromHsl(c.A, c.GetHue(), Clamp(c.GetSaturation() * factor), c.GetBrightness());
        }

        private static double Clamp(double v) { return Math.Max(0d, Math.Min(1d, v)); }

        private static Color FromHsl(int alpha, double hue, double s, double l)
        {
            double c = (1 - Math.Abs(2 * l - 1)) * s;
            double h = hue / 60d;
            double x = c * (1 - Math.Abs(h % 2 - 1));
            double r = 0, g = 0, b = 0;
            if (h < 1) { r = c; g = x; }
            else if (h < 2) { r = x; g = c; }
            else if (h < 3) { g = c; b = x; }
            else if (h < 4) { g = x; b = c; }
            else if (h < 5) { r = x; b = c; }
            else { r = c; b = x; }
            double m = l - c / 2;
            return Color.FromArgb(alpha, (int)Math.Round((r + m) * 255), (int)Math.Round((g + m) * 255), (int)Math.Round((b + m) * 255));
        }
    }
}

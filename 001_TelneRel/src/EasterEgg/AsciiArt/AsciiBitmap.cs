using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Text;

namespace TelneRel.EasterEgg.AsciiArt
{
    /// <summary>
    /// Turns a picture into lines of characters, darker blocks of pixels into denser characters.
    /// </summary>
    internal static class AsciiBitmap
    {
        /// <summary>From the densest character to a blank.</summary>
        private const string Ramp = "$@B%8&WM#*oahkbdpqwmZO0QLCJUYXzcvunxrjft/\\|()1{}[]?-_+~<>i!lI;:,\"^`'. ";

        /// <summary>The picture resized by the factor, at least one pixel each way.</summary>
        public static Bitmap ScaleBitmap(Bitmap image, float scale)
        {
            Bitmap scaled = new Bitmap(Math.Max(1, (int)(image.Width * scale)), Math.Max(1, (int)(image.Height * scale)));
            using (Graphics g = Graphics.FromImage(scaled))
            {
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.DrawImage(image, 0, 0, scaled.Width, scaled.Height);
            }
            return scaled;
        }

        /// <summary>
        /// One character for each square of pixelsToChar pixels, from a scale of charsNumber
        /// characters taken evenly from the ramp.
        /// </summary>
        public static string ASCIIFilter(Bitmap image, int pixelsToChar, int charsNumber)
        {
            int levels = Math.Max(2, Math.Min(charsNumber, Ramp.Length));
            StringBuilder sb = new StringBuilder();
            for (int y = 0; y < image.Height; y += pixelsToChar)
            {
                for (int x = 0; x < image.Width; x += pixelsToChar)
                {
                    float brightness = 0;
                    int count = 0;
                    for (int j = y; j < Math.Min(y + pixelsToChar, image.Height); j++)
                        for (int i = x; i < Math.Min(x + pixelsToChar, image.Width); i++, count++)
                            brightness += image.GetPixel(i, j).GetBrightness();
                    int level = (int)(brightness / count * (levels - 1) + 0.5f);
                    sb.Append(Ramp[level * (Ramp.Length - 1) / (levels - 1)]);
                }
                sb.AppendLine();
            }
            return sb.ToString();
        }
    }
}

using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net;

namespace TelneRel
{
    /// <summary>
    /// Images from the network and between formats.
    /// </summary>
    public static class ImageHelper
    {
        /// <summary>The image at the address; null when it cannot be downloaded or read.</summary>
        public static Image GetImage(Uri uri)
        {
            try
            {
                using (WebClient wc = new WebClient())
                using (MemoryStream ms = new MemoryStream(wc.DownloadData(uri)))
                using (Image img = Image.FromStream(ms))
                    return new Bitmap(img);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// The bitmap as a heat camera sees it: each pixel's brightness mapped onto a thermal scale
        /// that runs from black through blue, red and yellow to white.
        /// </summary>
        public static Image Convert(Bitmap bmp)
        {
            Color[] stops = { Color.Black, Color.Blue, Color.Red, Color.Yellow, Color.White };
            Bitmap copy = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format32bppArgb);
            using (Graphics g = Graphics.FromImage(copy))
                g.DrawImage(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
            Rectangle all = new Rectangle(0, 0, copy.Width, copy.Height);
            BitmapData data = copy.LockBits(all, ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb);
            int[] pixels = new int[data.Stride / 4 * copy.Height];
            System.Runtime.InteropServices.Marshal.Copy(data.Scan0, pixels, 0, pixels.Length);
            for (int i = 0; i < pixels.Length; i++)
            {
                float heat = Color.FromArgb(pixels[i]).GetBrightness() * (stops.Length - 1);
                int low = Math.Min((int)heat, stops.Length - 2);
                float t = heat - low;
                Color a = stops[low], b = stops[low + 1];
                pixels[i] = Color.FromArgb(255, (int)(a.R + (b.R - a.R) * t), (int)(a.G + (b.G - a.G) * t), (int)(a.B + (b.B - a.B) * t)).ToArgb();
            }
            System.Runtime.InteropServices.Marshal.Copy(pixels, 0, data.Scan0, pixels.Length);
            copy.UnlockBits(data);
            return copy;
        }
    }
}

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

        /// <summary>A copy of the bitmap in 32-bit ARGB, the format the image effects work on.</summary>
        public static Image Convert(Bitmap bmp)
        {
            Bitmap copy = new Bitmap(bmp.Width, bmp.Height, PixelFormat.Format32bppArgb);
            using (Graphics g = Graphics.FromImage(copy))
                g.DrawImage(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
            return copy;
        }
    }
}

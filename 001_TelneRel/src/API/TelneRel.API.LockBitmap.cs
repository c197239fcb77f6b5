using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Linq;
using System.Runtime.InteropServices;

namespace TelneRel.API
{
    /// <summary>
    /// Copies a bitmap's pixels into a managed array for fast access. LockBits must run before
    /// GetPixel or SetPixel, and changes reach the bitmap only when UnlockBits copies the array
    /// back and releases the lock.
    /// </summary>
    public class LockBitmap
    {
        public byte[] Pixels { get; set; }
        public int Depth { get; private set; }
        public int Width { get; private set; }
        public int Height { get; private set; }
        private Bitmap source = null;
        private IntPtr Iptr = IntPtr.Zero;
        private BitmapData bitmapData = null;

        public LockBitmap(Bitmap source)
        {
            this.source = source;
        }

        /// <summary>
        /// Lock bitmap data
        /// </summary>
        public void LockBits()
        {
            try
            {
                // Get width and height of bitmap
                Width = source.Width;
                Height = source.Height;

                // get total locked pixels count
                int PixelCount = Width * Height;

                // Create rectangle to lock
                Rectangle rect = new Rectangle(0, 0, Width, Height);

                // get source bitmap pixel format size
                Depth = System.Drawing.Image.GetPixelFormatSize(source.PixelFormat);

                // Check if bpp (Bits Per Pixel) is 8, 24, or 32
                if (Depth != 8 && Depth != 24 && Depth != 32)
                {
                    // Only whole-byte pixel sizes are accepted, so every pixel starts on a byte
                    // boundary.
                    throw new ArgumentException("Only 8, 24 and 32 bpp images are supported.");
                }

                // Lock bitmap and return bitmap data
                bitmapData = source.LockBits(rect, ImageLockMode.ReadWrite,
                                             source.PixelFormat);

                // create byte array to copy pixel values
                int step = Depth / 8;
                // Size is Width * Height * bytes per pixel, e.g. 100 x 50 at 24 bpp gives 15000
                // bytes.
                Pixels = new byte[PixelCount * step];
                Iptr = bitmapData.Scan0;

                // Copy data from pointer to array, one row at a time to skip stride padding
                int rowBytes = Width * step;
                for (int y = 0; y < Height; y++)
                    Marshal.Copy(new IntPtr(Iptr.ToInt64() + (long)y * bitmapData.Stride), Pixels, y * rowBytes, rowBytes);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Unlock bitmap data
        /// </summary>
        public void UnlockBits()
        {
            try
            {
                // Copy data from byte array to pointer, one row at a time to skip stride padding
                int rowBytes = Width * (Depth / 8);
                for (int y = 0; y < Height; y++)
                    Marshal.Copy(Pixels, y * rowBytes, new IntPtr(Iptr.ToInt64() + (long)y * bitmapData.Stride), rowBytes);

                // Unlock bitmap data
                source.UnlockBits(bitmapData);
            }
            catch (Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Get the color of the specified pixel
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <returns></returns>
        public Color GetPixel(int x, int y)
        {
            Color clr = Color.Empty;

            // Get color components count
            int cCount = Depth / 8;

            // Get start index of the specified pixel
            int i = ((y * Width) + x) * cCount;

            // Rejects a pixel whose last byte would lie past the end of the array.
            if (i > Pixels.Length - cCount)
                throw new IndexOutOfRangeException();

            if (Depth == 32) // For 32 bpp get Red, Green, Blue and Alpha
            {
                // Bytes are stored blue first, so the order is B, G, R, then A.
                byte b = Pixels[i];
                byte g = Pixels[i + 1];
                byte r = Pixels[i + 2];
                byte a = Pixels[i + 3];
                clr = Color.FromArgb(a, r, g, b);
            }
            if (Depth == 24) // For 24 bpp get Red, Green and Blue
            {
                byte b = Pixels[i];
                byte g = Pixels[i + 1];
                byte r = Pixels[i + 2];
                clr = Color.FromArgb(r, g, b);
            }
            if (Depth == 8)
            // For 8 bpp get color value (Red, Green and Blue values are the same)
            {
                byte c = Pixels[i];
                clr = Color.FromArgb(c, c, c);
            }
            return clr;
        }

        /// <summary>
        /// Set the color of the specified pixel
        /// </summary>
        /// <param name="x"></param>
        /// <param name="y"></param>
        /// <param name="color"></param>
        public void SetPixel(int x, int y, Color color)
        {
            // Get color components count
            int cCount = Depth / 8;

            // Get start index of the specified pixel
            int i = ((y * Width) + x) * cCount;

            if (Depth == 32) // For 32 bpp set Red, Green, Blue and Alpha
            {
                Pixels[i] = color.B;
                Pixels[i + 1] = color.G;
                Pixels[i + 2] = color.R;
                Pixels[i + 3] = color.A;
            }
            if (Depth == 24) // For 24 bpp set Red, Green and Blue
            {
                Pixels[i] = color.B;
                Pixels[i + 1] = color.G;
                Pixels[i + 2] = color.R;
            }
            if (Depth == 8)
            // For 8 bpp set color value (Red, Green and Blue values are the same)
            {
                // At 8 bpp only the blue component is stored.
                Pixels[i] = color.B;
            }
        }

        // Check if all colors are identical
        public bool All(Color color)
        {
            // Returns true only when every pixel equals color. A null source, an empty image or
            // any exception gives false.
            bool retValue = false;

            if (source == null)
                return retValue;

            try
            {
                LockBits();

                if( Height == 0 || Width == 0 )
                    return retValue;

                // check colors
                else
                    retValue = true;

                for (int y = 0; y < Height; y++)
                {
                    for (int x = 0; x < Width; x++)
                    {
                        // ToArgb compares the packed value, so a named Color matches an equal
                        // pixel read back with FromArgb.
                        if( GetPixel(x, y).ToArgb() != color.ToArgb() )
                        {
                            retValue = false;
                            break;
                        }
                    }
                    
                    // exit loop?
                    if (retValue == false)
                        break;
                }
            }
            catch{ retValue = false; }
            finally
            {
                // bitmapData is set only once a lock has been taken, so the unlock is skipped when
                // LockBits failed before locking.
                if (bitmapData != null)
                    UnlockBits();
            }

            return retValue;
        }
    }
}

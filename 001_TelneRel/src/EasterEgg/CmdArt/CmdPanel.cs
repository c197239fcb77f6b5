/*
 * Hosts a newly allocated console window inside this panel and prints the panel's image into it as
 * colored shade characters. Initialize allocates the console, finds its window by title, reparents
 * it into the panel, maximizes it and strips its frame, then calls ConsoleWriteImage, which scales
 * the image and prints each pixel through ConsoleWritePixel. Release detaches the process from
 * that console. Any failure along the way makes Initialize return false.
 */
namespace TelneRel.EasterEgg.CmdArt
{
    #region using directives

    using System;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;

    #endregion using directives

    #region CmdPanel

    class CmdPanel : Panel
    {
        #region Properties

        public Bitmap Image { get; set; }

        #endregion Properties

        #region Functions

        /// <summary>
        /// The winning index is cast straight to ConsoleColor, so entry order must match
        /// ConsoleColor order; reordering entries changes the printed colors.
        /// </summary>
        static int[] cColors = new int[] 
    {
      0x000000,
      0x000080,
      0x008000,
      0x008080,
      0x800000,
      0x800080,
      0x808000,
      0xC0C0C0,
      0x808080,
      0x0000FF,
      0x00FF00,
      0x00FFFF,
      0xFF0000,
      0xFF00FF,
      0xFFFF00,
      0xFFFFFF
    };

        static void ConsoleWritePixel(Color cValue)
        {
            Color[] cTable = cColors.Select(x => Color.FromArgb(x)).ToArray();
            char[] rList = new char[] { '░', '▒', '▓', '█' };

            // Holds foreground index, background index, shade count and error, starting at the
            // solid shade with the largest possible error.
            int[] bestHit = new int[] { 0, 0, 4, int.MaxValue };

            for (int rChar = rList.Length; rChar > 0; rChar--)
            {
                for (int cFore = 0; cFore < cTable.Length; cFore++)
                {
                    for (int cBack = 0; cBack < cTable.Length; cBack++)
                    {
                        // The foreground is weighted by rChar quarters; for example rChar 2 with
                        // foreground red 255 and background red 0 gives (510 + 0) / 4 = 127.
                        int R = (cTable[cFore].R * rChar + cTable[cBack].R * (rList.Length - rChar)) / rList.Length;
                        int G = (cTable[cFore].G * rChar + cTable[cBack].G * (rList.Length - rChar)) / rList.Length;
                        int B = (cTable[cFore].B * rChar + cTable[cBack].B * (rList.Length - rChar)) / rList.Length;

                        int diff = (cValue.R - R) * (cValue.R - R) + (cValue.G - G) * (cValue.G - G) + (cValue.B - B) * (cValue.B - B);

                        // The two middle shades are dropped when their squared RGB error exceeds
                        // 50000, while the lightest and solid shades are always considered.
                        if (rChar > 1 && rChar < 4 && diff > 50000)
                            continue;

                        // Strict less-than keeps the first candidate on ties, and denser shades
                        // are tried first.
                        if (diff < bestHit[3])
                        {
                            bestHit[3] = diff;
                            bestHit[0] = cFore;
                            bestHit[1] = cBack;
                            bestHit[2] = rChar;
                        }
                    }
                }
            }

            Console.ForegroundColor = (ConsoleColor)bestHit[0];
            Console.BackgroundColor = (ConsoleColor)bestHit[1];
            Console.Write(rList[bestHit[2] - 1]);
        }

        static void ConsoleWriteImage(Bitmap source)
        {
            int maxWidth = 39;
            // Fits the image into a 39-unit box keeping its aspect; for example 800x600 gives
            // ratio 0.04875 and a 39x29 size, which prints 29 rows of 78 characters.
            decimal ratio = Math.Min(decimal.Divide(maxWidth, source.Width), decimal.Divide(maxWidth, source.Height));
            Size newSize = new Size((int)(source.Width * ratio), (int)(source.Height * ratio));

            // The image is resampled to twice the scaled width, so each output row prints two
            // characters per scaled column.
            using (Bitmap bitmap = new Bitmap(source, newSize.Width * 2, newSize.Height))
            {
                for (int h = 0; h < newSize.Height; h++)
                {
                    for (int w = 0; w < newSize.Width; w++)
                    {
                        ConsoleWritePixel(bitmap.GetPixel(w * 2, h));
                        ConsoleWritePixel(bitmap.GetPixel(w * 2 + 1, h));
                    }
                    Console.WriteLine();
                }
            }
            Console.ResetColor();
        }

        public bool Initialize()
        {
            bool result = false;

            try
            {
                if (Image == null) 
                    return result;

                if (API.API.AllocConsole() <= 0) 
                    return result;

                // The console window is found through its title, and a missing match returns
                // false.
                IntPtr hCWnd = API.API.FindWindowByCaption(IntPtr.Zero, Console.Title);
                if (hCWnd == IntPtr.Zero) 
                    return result;

                API.API.SetParent(hCWnd, this.Handle);
                result = true;
                if (result)
                {
                    API.API.SendMessage(hCWnd, API.API.WM_SYSCOMMAND, API.API.SC_MAXIMIZE, null);
                    int style = API.API.GetWindowLong(hCWnd, API.API.GWL_STYLE);
                    // Clearing the border and dialog-frame bits removes the caption bar;
                    // SWP_FRAMECHANGED then applies the new style without moving, sizing or
                    // reordering the window.
                    style = style & ~(API.API.WS_BORDER | API.API.WS_DLGFRAME);
                    API.Windows.modWindows.SetWindowLong(hCWnd, API.API.GWL_STYLE, style);
                    const uint uflags = API.API.SWP_NOMOVE | API.API.SWP_NOSIZE | API.API.SWP_NOZORDER | API.API.SWP_FRAMECHANGED;
                    API.Windows.modWindows.SetWindowPos(hCWnd, IntPtr.Zero, 0, 0, 0, 0, uflags);
                }
            }
            catch
            {
                result = false;
            }

            if (!result)
                return result;

            try
            {
                // Drawing runs only after the console is embedded; an exception while drawing,
                // such as a zero-size image dividing by zero, turns the result false.
                ConsoleWriteImage(Image);
            }
            catch
            {
                result = false;
            }

            return result;
        }

        public void Art()
        {
        }

        public bool Release()
        {
            // Detaches the process from the console allocated in Initialize.
            return API.API.FreeConsole();
        }

        #endregion Functions
    }

    #endregion CmdPanel
}

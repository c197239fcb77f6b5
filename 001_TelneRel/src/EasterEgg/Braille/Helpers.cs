/*
 * Turns text into a bitmap of six-dot cells and builds dot-drawing replacements for Krypton
 * controls. Both TextToImage overloads follow the same path. They split the text into lines to
 * size the canvas, then draw one block per character from a six-character pattern. Line breaks and
 * unmapped characters are marked with a reserved colour in the block's top-left pixel. The blocks
 * are then laid out left to right with wrapping and disposed. Clone picks a replacement by exact
 * control type and copies style, text and, for some types, size and event handlers.
 */
using ComponentFactory.Krypton.Toolkit;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Braille
{
    internal static class Helpers
    {
        #region Methods
        /// <summary>
        /// Returns a bitmap whose width is the longest line times the cell width and whose height
        /// is the line count times the cell height. The caller owns the bitmap and disposes it.
        /// Text that cannot be split, or that gives a zero-sized canvas, yields a 1x1 bitmap filled
        /// with backColor.
        /// </summary>
        public static Bitmap TextToImage(string text, int fontSize, Color backColor, Color foreColor, bool drawBlanks)
        {
            string[] linesArray = new string[0];
            // Cell geometry for fontSize 8 is diameter 6 and center 3. That gives blockX = 16 + 6
            // = 22 and blockY = 24 + 6 = 30, which is room for two columns and three rows of dots
            // spaced fontSize apart and offset by center.
            int diameter = fontSize - 2;
            int center = diameter / 2;
            int blockX = fontSize * 2 + center * 2;
            int blockY = fontSize * 3 + center * 2;
            // Marker colours are written into pixel (0,0) of blocks that are not drawn normally.
            // They let the layout pass tell a row break, a skipped newline and an unmapped
            // character apart from a regular cell.
            Color colorFF = Color.FromArgb(255, 255, 255, 0);
            Color colorLF = Color.FromArgb(255, 0, 255, 255);
            Color colorAny = Color.FromArgb(255, 255, 0, 255);
            Bitmap bitmap = null;
            try
            {
                // A null text throws here and is caught, giving the 1x1 fallback. Splitting on
                // both \r\n and \n only counts lines for sizing; the drawing pass below walks the
                // raw characters one by one.
                linesArray = text.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
            }
            catch
            {
                bitmap = new Bitmap(1, 1);
                using (Graphics graph = Graphics.FromImage(bitmap))
                {
                    graph.Clear(backColor);
                }
                return bitmap;
            }
            // Example: "ab\r\ncde" splits into two lines, so at fontSize 8 the canvas is 3 * 22 =
            // 66 wide and 2 * 30 = 60 tall.
            Size bitmapSize = new Size(0, linesArray.Count() * blockY);
            foreach (string line in linesArray)
            {
                if (line.Length * blockX > bitmapSize.Width) bitmapSize.Width = line.Length * blockX;
            }
            List<Bitmap> bitmapBlocks = new List<Bitmap>();
            try
            {
                // A zero width makes the Bitmap constructor throw, as happens for empty text or
                // text made only of line breaks. So empty text ends in the 1x1 fallback before the
                // IsNullOrEmpty check below.
                bitmap = new Bitmap(bitmapSize.Width, bitmapSize.Height);
            }
            catch
            {
                bitmap = new Bitmap(1, 1);
                using (Graphics graph = Graphics.FromImage(bitmap))
                {
                    graph.Clear(backColor);
                }
                return bitmap;
            }
            using (Graphics graph = Graphics.FromImage(bitmap))
            {
                graph.SmoothingMode = SmoothingMode.None;
                graph.Clear(backColor);
                if (string.IsNullOrEmpty(text)) return bitmap;
                // Lowercasing lets upper- and lower-case letters share one pattern.
                string textL = text.ToLower();
                for (int iC = 0; iC < textL.Length; iC++)
                {
                    char character = textL[iC];
                    string reference = string.Empty;
                    // Every character of the text, including break characters, gets its own block.
                    // All blocks are kept until layout finishes and are then disposed.
                    Bitmap bitmapBlock = new Bitmap(blockX, blockY);
                    using (Graphics blockGraph = Graphics.FromImage(bitmapBlock))
                    {
                        int posX = 0;
                        int posY = -fontSize;
                        string charStr = character.ToString();
                        blockGraph.SmoothingMode = SmoothingMode.AntiAlias;
                        blockGraph.Clear(backColor);
                        // Each pattern lists six dots, '1' for filled and '0' for empty.
                        // Characters with a pattern break out of the switch to be drawn. The last
                        // four cases add a finished block themselves and continue to the next
                        // character.
                        switch (charStr)
                        {
                            case "a":
                                reference = "100000"; break;
                            case "b":
                                reference = "110000"; break;
                            case "c":
                                reference = "100100"; break;
                            case "d":
                                reference = "100110"; break;
                            case "e":
                                reference = "100010"; break;
                            case "f":
                                reference = "110100"; break;
                            case "g":
                                reference = "110110"; break;
                            case "h":
                                reference = "110010"; break;
                            case "i":
                                reference = "010100"; break;
                            case "j":
                                reference = "010110"; break;
                            case "k":
                                reference = "101000"; break;
                            case "l":
                                reference = "111000"; break;
                            case "m":
                                reference = "101100"; break;
                            case "n":
                                reference = "101110"; break;
                            case "o":
                                reference = "101010"; break;
                            case "p":
                                reference = "111100"; break;
                            case "q":
                                reference = "111110"; break;
                            case "r":
                                reference = "111010"; break;
                            case "s":
                                reference = "011100"; break;
                            case "t":
                                reference = "011110"; break;
                            case "u":
                                reference = "101001"; break;
                            case "v":
                                reference = "111001"; break;
                            case "w":
                                reference = "010111"; break;
                            case "x":
                                reference = "101101"; break;
                            case "y":
                                reference = "101111"; break;
                            case "z":
                                reference = "101011"; break;
                            case "1":
                                reference = "010000"; break;
                            case "2":
                                reference = "011000"; break;
                            case "3":
                                reference = "010010"; break;
                            case "4":
                                reference = "010011"; break;
                            case "5":
                                reference = "010001"; break;
                            case "6":
                                reference = "011010"; break;
                            case "7":
                                reference = "011011"; break;
                            case "8":
                                reference = "011001"; break;
                            case "9":
                                reference = "001010"; break;
                            case "0":
                                reference = "001011"; break;
                            case "&":
                                reference = "111101"; break;
                            case "=":
                                reference = "111111"; break;
                            case "(":
                                reference = "111011"; break;
                            case "!":
                                reference = "011101"; break;
                            case ")":
                                reference = "011111"; break;
                            case "*":
                                reference = "100001"; break;
                            case "<":
                                reference = "110001"; break;
                            case "%":
                                reference = "100101"; break;
                            case "?":
                                reference = "100111"; break;
                            case ":":
                                reference = "100011"; break;
                            case "$":
                                reference = "110101"; break;
                            case "]":
                                reference = "110111"; break;
                            case "\\":
                                reference = "110011"; break;
                            case "[":
                                reference = "010101"; break;
                            case "/":
                                reference = "001100"; break;
                            case "+":
                                reference = "001101"; break;
                            case "#":
                                reference = "001111"; break;
                            case ">":
                                reference = "001110"; break;
                            case "'":
                                reference = "001000"; break;
                            case "-":
                                reference = "001001"; break;
                            case "@":
                                reference = "000100"; break;
                            case "^":
                                reference = "000110"; break;
                            case "_":
                                reference = "000111"; break;
                            case "\"":
                                reference = "000010"; break;
                            case ".":
                                reference = "000101"; break;
                            case ";":
                                reference = "000011"; break;
                            case ",":
                                reference = "000001"; break;
                            case " ":
                                // A space is a blank block with backColor at (0,0), so layout
                                // treats it as a normal cell and it takes up one cell width.
                                blockGraph.SmoothingMode = SmoothingMode.None;
                                blockGraph.Clear(backColor);
                                bitmapBlocks.Add(bitmapBlock);
                                continue;
                            case "\r":
                                // \r becomes the row-break marker; its block is never drawn onto
                                // the canvas.
                                blockGraph.SmoothingMode = SmoothingMode.None;
                                blockGraph.Clear(Color.White);
                                bitmapBlock.SetPixel(0,0, colorFF);
                                bitmapBlocks.Add(bitmapBlock);
                                continue;
                            case "\n":
                                // \n gets its own marker, which layout skips, so \r\n breaks a row
                                // once. A lone \n gives no break by itself; the following text
                                // stays on the same row until it wraps.
                                blockGraph.SmoothingMode = SmoothingMode.None;
                                blockGraph.Clear(Color.White);
                                bitmapBlock.SetPixel(0, 0, colorLF);
                                bitmapBlocks.Add(bitmapBlock);
                                continue;
                            default:
                                // Any character without a pattern, such as a tab or an accented
                                // letter, is marked, skipped by layout, and takes no space.
                                blockGraph.SmoothingMode = SmoothingMode.None;
                                blockGraph.Clear(Color.White);
                                bitmapBlock.SetPixel(0, 0, colorAny);
                                bitmapBlocks.Add(bitmapBlock);
                                continue;
                        }
                        // Dots are placed column by column. posY starts at -fontSize, so at
                        // fontSize 8 the first three characters land at (0,0), (0,8) and (0,16).
                        // Then posY reaches 24, exceeds 16 and resets, giving (8,0), (8,8) and
                        // (8,16). For "100000" only the top-left dot is filled.
                        foreach (char refChar in reference.ToCharArray())
                        {
                            posY += fontSize;
                            if (posY > fontSize * 2)
                            {
                                posY = 0;
                                posX += fontSize;
                            }
                            // Each dot's box starts center pixels in from its grid point, so at
                            // fontSize 8 the top-left dot spans pixels 3 to 9 on both axes.
                            if (refChar == "1".ToCharArray()[0])
                            {
                                blockGraph.FillEllipse(new SolidBrush(foreColor), new Rectangle(new Point(posX + center, posY + center), new Size(diameter, diameter)));
                            }
                            else
                            {
                                // Empty dots are outlined only when drawBlanks is set; otherwise
                                // they stay as background.
                                if (drawBlanks)
                                {
                                    blockGraph.DrawEllipse(new System.Drawing.Pen(new SolidBrush(foreColor)), new Rectangle(new Point(posX + center, posY + center), new Size(diameter, diameter)));
                                }
                            }
                        }
                        bitmapBlocks.Add(bitmapBlock);
                    }
                }
                // All blocks share one size, so tmpX starts one cell to the left and the first
                // drawn cell lands at x = 0 after the advance below. The list holds at least one
                // block here, because text is non-empty.
                int tmpX = -bitmapBlocks[0].Width;
                int tmpY = 0;
                foreach (Bitmap bitmapBlock in bitmapBlocks)
                {
                    // The block's top-left pixel tells its kind. Glyph and space blocks are
                    // cleared to backColor, and their dots start center pixels in from that
                    // corner.
                    Color checkPixel = bitmapBlock.GetPixel(0, 0);
                    if (checkPixel == colorFF)
                    {
                        // A row break resets tmpX one cell to the left and moves down a row, so
                        // the next cell starts at x = 0.
                        tmpX = -bitmapBlock.Width;
                        tmpY += bitmapBlock.Height;
                        continue;
                    }
                    if (checkPixel == colorLF)
                    {
                        continue;
                    }
                    if (checkPixel == colorAny)
                    {
                        continue;
                    }
                    tmpX += bitmapBlock.Width;
                    // Wraps when the next cell would pass the canvas edge. For "ab\ncde" at
                    // fontSize 8 the canvas is 66 wide, and a, b and c land at 0, 22 and 44. d
                    // would need 66 + 22 > 66, so it wraps to x = 0 on the second row, with e at
                    // 22.
                    if (tmpX + bitmapBlock.Width > bitmapSize.Width)
                    {
                        tmpX = 0;
                        tmpY += bitmapBlock.Height;
                    }
                    Point pos = new Point(tmpX, tmpY);
                    graph.DrawImage(bitmapBlock, pos);
                }
                // Disposes each intermediate block once layout is done, so only the returned
                // bitmap remains.
                while (bitmapBlocks.Count > 0)
                {
                    Image bitmapTmp = bitmapBlocks[0];
                    bitmapBlocks.RemoveAt(0);
                    bitmapTmp.Dispose();
                    bitmapTmp = null;
                }
            }
            return bitmap;
        }
        /// <summary>
        /// Draws the same way as the other overload, but the canvas is the given area and rows wrap
        /// at area.Width. Cells placed below area.Height fall outside the bitmap and are not seen.
        /// BrailleButton calls this overload to fit text to its client size.
        /// </summary>
        public static Bitmap TextToImage(string text, int fontSize, Size area, Color backColor, Color foreColor, bool drawBlanks)
        {
            string[] linesArray = new string[0];
            int diameter = fontSize - 2;
            int center = diameter / 2;
            int blockX = fontSize * 2 + center * 2;
            int blockY = fontSize * 3 + center * 2;
            Color colorFF = Color.FromArgb(255, 255, 255, 0);
            Color colorLF = Color.FromArgb(255, 0, 255, 255);
            Color colorAny = Color.FromArgb(255, 255, 0, 255);
            Bitmap bitmap = null;
            try
            {
                linesArray = text.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
            }
            catch
            {
                bitmap = new Bitmap(1, 1);
                using (Graphics graph = Graphics.FromImage(bitmap))
                {
                    graph.Clear(backColor);
                }
                return bitmap;
            }
            List<Bitmap> bitmapBlocks = new List<Bitmap>();
            try
            {
                // A zero or negative area makes the constructor throw and returns the 1x1
                // fallback, as a null text does at the Split above. Empty text instead gives an
                // area-sized bitmap of backColor from the check below.
                bitmap = new Bitmap(area.Width, area.Height);
            }
            catch
            {
                bitmap = new Bitmap(1, 1);
                using (Graphics graph = Graphics.FromImage(bitmap))
                {
                    graph.Clear(backColor);
                }
                return bitmap;
            }
            using (Graphics graph = Graphics.FromImage(bitmap))
            {
                graph.SmoothingMode = SmoothingMode.None;
                graph.Clear(backColor);
                if (string.IsNullOrEmpty(text)) return bitmap;
                string textL = text.ToLower();
                for (int iC = 0; iC < textL.Length; iC++)
                {
                    char character = textL[iC];
                    string reference = string.Empty;
                    Bitmap bitmapBlock = new Bitmap(blockX, blockY);
                    using (Graphics blockGraph = Graphics.FromImage(bitmapBlock))
                    {
                        int posX = 0;
                        int posY = -fontSize;
                        string charStr = character.ToString();
                        blockGraph.SmoothingMode = SmoothingMode.AntiAlias;
                        blockGraph.Clear(backColor);
                        // This is the same pattern table and the same space, break and unmapped
                        // cases as in the first overload, so a change to one needs the same change
                        // in the other.
                        switch (charStr)
                        {
                            case "a":
                                reference = "100000"; break;
                            case "b":
                                reference = "110000"; break;
                            case "c":
                                reference = "100100"; break;
                            case "d":
                                reference = "100110"; break;
                            case "e":
                                reference = "100010"; break;
                            case "f":
                                reference = "110100"; break;
                            case "g":
                                reference = "110110"; break;
                            case "h":
                                reference = "110010"; break;
                            case "i":
                                reference = "010100"; break;
                            case "j":
                                reference = "010110"; break;
                            case "k":
                                reference = "101000"; break;
                            case "l":
                                reference = "111000"; break;
                            case "m":
                                reference = "101100"; break;
                            case "n":
                                reference = "101110"; break;
                            case "o":
                                reference = "101010"; break;
                            case "p":
                                reference = "111100"; break;
                            case "q":
                                reference = "111110"; break;
                            case "r":
                                reference = "111010"; break;
                            case "s":
                                reference = "011100"; break;
                            case "t":
                                reference = "011110"; break;
                            case "u":
                                reference = "101001"; break;
                            case "v":
                                reference = "111001"; break;
                            case "w":
                                reference = "010111"; break;
                            case "x":
                                reference = "101101"; break;
                            case "y":
                                reference = "101111"; break;
                            case "z":
                                reference = "101011"; break;
                            case "1":
                                reference = "010000"; break;
                            case "2":
                                reference = "011000"; break;
                            case "3":
                                reference = "010010"; break;
                            case "4":
                                reference = "010011"; break;
                            case "5":
                                reference = "010001"; break;
                            case "6":
                                reference = "011010"; break;
                            case "7":
                                reference = "011011"; break;
                            case "8":
                                reference = "011001"; break;
                            case "9":
                                reference = "001010"; break;
                            case "0":
                                reference = "001011"; break;
                            case "&":
                                reference = "111101"; break;
                            case "=":
                                reference = "111111"; break;
                            case "(":
                                reference = "111011"; break;
                            case "!":
                                reference = "011101"; break;
                            case ")":
                                reference = "011111"; break;
                            case "*":
                                reference = "100001"; break;
                            case "<":
                                reference = "110001"; break;
                            case "%":
                                reference = "100101"; break;
                            case "?":
                                reference = "100111"; break;
                            case ":":
                                reference = "100011"; break;
                            case "$":
                                reference = "110101"; break;
                            case "]":
                                reference = "110111"; break;
                            case "\\":
                                reference = "110011"; break;
                            case "[":
                                reference = "010101"; break;
                            case "/":
                                reference = "001100"; break;
                            case "+":
                                reference = "001101"; break;
                            case "#":
                                reference = "001111"; break;
                            case ">":
                                reference = "001110"; break;
                            case "'":
                                reference = "001000"; break;
                            case "-":
                                reference = "001001"; break;
                            case "@":
                                reference = "000100"; break;
                            case "^":
                                reference = "000110"; break;
                            case "_":
                                reference = "000111"; break;
                            case "\"":
                                reference = "000010"; break;
                            case ".":
                                reference = "000101"; break;
                            case ";":
                                reference = "000011"; break;
                            case ",":
                                reference = "000001"; break;
                            case " ":
                                blockGraph.SmoothingMode = SmoothingMode.None;
                                blockGraph.Clear(backColor);
                                bitmapBlocks.Add(bitmapBlock);
                                continue;
                            case "\r":
                                blockGraph.SmoothingMode = SmoothingMode.None;
                                blockGraph.Clear(Color.White);
                                bitmapBlock.SetPixel(0, 0, colorFF);
                                bitmapBlocks.Add(bitmapBlock);
                                continue;
                            case "\n":
                                blockGraph.SmoothingMode = SmoothingMode.None;
                                blockGraph.Clear(Color.White);
                                bitmapBlock.SetPixel(0, 0, colorLF);
                                bitmapBlocks.Add(bitmapBlock);
                                continue;
                            default:
                                blockGraph.SmoothingMode = SmoothingMode.None;
                                blockGraph.Clear(Color.White);
                                bitmapBlock.SetPixel(0, 0, colorAny);
                                bitmapBlocks.Add(bitmapBlock);
                                continue;
                        }
                        // Placement is column-first here too: at fontSize 10, posY runs 0, 10, 20
                        // in column x = 0, then 0, 10, 20 at x = 10.
                        foreach (char refChar in reference.ToCharArray())
                        {
                            posY += fontSize;
                            if (posY > fontSize * 2)
                            {
                                posY = 0;
                                posX += fontSize;
                            }
                            if (refChar == "1".ToCharArray()[0])
                            {
                                // At fontSize 10 the dots are 8 across and offset by 4, inside a
                                // 28 by 38 block.
                                blockGraph.FillEllipse(new SolidBrush(foreColor), new Rectangle(new Point(posX + center, posY + center), new Size(diameter, diameter)));
                            }
                            else
                            {
                                if (drawBlanks)
                                {
                                    blockGraph.DrawEllipse(new System.Drawing.Pen(new SolidBrush(foreColor)), new Rectangle(new Point(posX + center, posY + center), new Size(diameter, diameter)));
                                }
                            }
                        }
                        bitmapBlocks.Add(bitmapBlock);
                    }
                }
                int tmpX = -bitmapBlocks[0].Width;
                int tmpY = 0;
                foreach (Bitmap bitmapBlock in bitmapBlocks)
                {
                    Color checkPixel = bitmapBlock.GetPixel(0, 0);
                    if (checkPixel == colorFF)
                    {
                        // A \r marker starts a new row at x = 0. Rows past the bottom of the area
                        // are drawn outside the bitmap.
                        tmpX = -bitmapBlock.Width;
                        tmpY += bitmapBlock.Height;
                        continue;
                    }
                    if (checkPixel == colorLF)
                    {
                        continue;
                    }
                    if (checkPixel == colorAny)
                    {
                        continue;
                    }
                    tmpX += bitmapBlock.Width;
                    // Wrapping here depends only on area.Width. A 94-pixel area at fontSize 8 fits
                    // cells at 0, 22, 44 and 66; the fifth would need 88 + 22 = 110 > 94, so it
                    // moves to x = 0 one row down.
                    if (tmpX + bitmapBlock.Width > area.Width)
                    {
                        tmpX = 0;
                        tmpY += bitmapBlock.Height;
                    }
                    Point pos = new Point(tmpX, tmpY);
                    graph.DrawImage(bitmapBlock, pos);
                }
                // Releases the per-character blocks; the returned bitmap is the caller's to
                // dispose.
                while (bitmapBlocks.Count > 0)
                {
                    Image bitmapTmp = bitmapBlocks[0];
                    bitmapBlocks.RemoveAt(0);
                    bitmapTmp.Dispose();
                    bitmapTmp = null;
                }
            }
            return bitmap;
        }
        /// <summary>
        /// Returns a dot-drawing replacement for a control whose type is exactly KryptonLabel,
        /// KryptonLinkLabel, KryptonButton or KryptonRichTextBox. It returns null for null and for
        /// any other type. Subclasses, including the replacement types themselves, do not match.
        /// </summary>
        public static Control Clone(Control c)
        {
            Control result = null;
            if (c == null) return result;
            if (c.GetType().Equals(typeof(KryptonLabel)))
            {
                KryptonLabel label = c as KryptonLabel;
                BrailleLabel braille = new BrailleLabel();
                // Labels copy only style and text; their size is left to BrailleLabel, which
                // resizes itself to its cells when painted.
                braille.LabelStyle = label.LabelStyle;
                braille.Text = label.Text;
                label = null;
                result = braille;
            }
            else
            if (c.GetType().Equals(typeof(KryptonLinkLabel)))
            {
                KryptonLinkLabel label = c as KryptonLinkLabel;
                BrailleLinkLabel braille = new BrailleLinkLabel();
                braille.LabelStyle = label.LabelStyle;
                braille.Text = label.Text;
                // Copies the reference in Component's non-public events field, so the clone uses
                // the same event handler list as the original. Handlers attached to the original,
                // such as link clicks, then run for the clone as well.
                FieldInfo info = typeof(Component).GetField("events", BindingFlags.Instance | BindingFlags.NonPublic);
                info.SetValue(braille, info.GetValue(label));
                info = null;
                label = null;
                result = braille;
            }
            else
            if (c.GetType().Equals(typeof(KryptonButton)))
            {
                KryptonButton button = c as KryptonButton;
                BrailleButton braille = new BrailleButton();
                // Buttons also copy Size, because BrailleButton fits its cells to the area it is
                // given.
                braille.ButtonStyle = button.ButtonStyle;
                braille.Size = button.Size;
                braille.Text = button.Text;
                FieldInfo info = typeof(Component).GetField("events", BindingFlags.Instance | BindingFlags.NonPublic);
                info.SetValue(braille, info.GetValue(button));
                info = null;
                button = null;
                result = braille;
            }
            else
            if (c.GetType().Equals(typeof(KryptonRichTextBox)))
            {
                // Only size and text are copied for the rich text box; style and event handlers
                // are not.
                BrailleRichTextBox braille = new BrailleRichTextBox();
                braille.Size = c.Size;
                braille.Text = c.Text;
                result = braille;
            }

            return result;
        }
        #endregion
    }
}

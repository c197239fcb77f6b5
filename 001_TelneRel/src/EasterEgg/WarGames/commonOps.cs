/*
 * Shared constants and a line-drawn vector font for the WarGames display. CommonOps fixes a
 * logical coordinate space of 10000 by 7500 units, a frame rate and one static Random.
 * TextDraw.DrawText places a string in that logical space according to its justification, scales
 * each character cell to the pixel size of the picture, and passes the cell to DrawLetter.
 * DrawLetter adds the strokes of the glyph to a ScreenCanvas. Characters without a glyph add no
 * strokes but still take up a cell.
 */
using System.Drawing;

namespace TelneRel.EasterEgg.WarGames
{
    internal abstract class CommonOps
    {
        #region constant data members

        public const int iMaxX = 10000;         // horizontal dimension of logical coordinate space
        public const int iMaxY = 7500;          // vertical dimension of logical coordinate space
        public const double FPS = 60.0;         // no. of frames per second

        #endregion

        #region static data members

        //-------------------------------------------------------------------------------
        // A single random number generator of the application.
        //-------------------------------------------------------------------------------

        public static System.Random rndGen = new System.Random();

        #endregion
    }

    //===============================================================================
    // Simple helper class for writing text into a ScreenCanvas display list.
    //-------------------------------------------------------------------------------

    internal class TextDraw : CommonOps
    {
        protected ScreenCanvas screenCanvas;    // the associated drawing area	

        //-------------------------------------------------------------------------------

        public enum Justify { LEFT, CENTER, RIGHT }

        //-------------------------------------------------------------------------------
        // draws a single plain string object to the screen canvas.
        //-------------------------------------------------------------------------------

        public static void DrawText(ScreenCanvas screenCanvas, string strText,
                                    Justify justification,
                                    int iTopLoc,
                                    int iLetterWidth, int iLetterHeight,
                                    int iPictX, int iPictY)
        {
            // This is the left edge of the first cell in logical units, not pixels.
            int left;                           // left edge of 1st char

            // For example, "GAME" with iLetterWidth 400 spans 1600 units. LEFT starts it at 100,
            // CENTER at (10000 - 1600) / 2 = 4200, and RIGHT at 10000 - 100 - 1600 = 8300.
            switch (justification)
            {
                case Justify.LEFT: left = 100;
                    break;
                // A string wider than iMaxX gives a negative left here and under RIGHT, so its
                // first letters land left of the picture.
                case Justify.CENTER: left = (int)((iMaxX - strText.Length * iLetterWidth) / 2.0);
                    break;
                case Justify.RIGHT: left = iMaxX - 100 - strText.Length * iLetterWidth;
                    break;
                // This case is only reached by a Justify value cast from an integer outside the
                // enum, and nothing is drawn.
                default: return;
            }

            // Each cell's position and size are scaled from logical to pixel units and truncated.
            // Continuing the example with an 800 by 600 picture, iTopLoc 3000 and iLetterHeight
            // 500, the first cell sits at (336, 240) and measures 32 by 40 pixels.
            for (int i = 0; i < strText.Length; i++)
                DrawLetter(screenCanvas, strText[i],
                           (int)((left + i * iLetterWidth) / (double)iMaxX * iPictX), (int)(iTopLoc / (double)iMaxY * iPictY),
                           (int)(iLetterWidth / (double)iMaxX * iPictX), (int)(iLetterHeight / (double)iMaxY * iPictY));
        }

        //-------------------------------------------------------------------------------
        // draws a letter object to the screen canvas
        // (letterLeft, letterTop) is the upper-left corner of drawing area
        // of this letter (in pixel coordinates).
        //-------------------------------------------------------------------------------

        private static void DrawLetter(ScreenCanvas screenCanvas, char chDraw,
                                       int letterLeft, int letterTop,
                                       int letterWidth, int letterHeight)
        {
            // This sets up the glyph grid inside the cell. a and b inset the stroke area by 20% of
            // the width on the left and 10% of the height on top. c and d are the midpoints
            // between those insets and the right and bottom edges e and f. For the cell (336, 240,
            // 32, 40) this gives a = 342, b = 244, c = 355, d = 262, e = 368 and f = 280.
            int a = (int)(letterLeft + letterWidth * 0.2);
            int b = (int)(letterTop + letterHeight * 0.1);
            int c = (a + letterLeft + letterWidth) / 2;
            int d = (b + letterTop + letterHeight) / 2;
            int e = letterLeft + letterWidth;
            int f = letterTop + letterHeight;

            #region  draw letter
            // Only '_', the digits, the capitals and a lowercase 'x' have cases. Any other
            // character, including a space or any other lowercase letter, adds no strokes, so it
            // becomes a blank cell.
            switch (chDraw)
            {
                case '_': screenCanvas.AddLine(new Point(e, f), new Point(a, f));
                    break;
                // AddLine gives both ends of the first edge, and each following AddLineTo gives
                // only the next corner. Together they trace the outline (a,b), (e,b), (e,f), (a,f)
                // and back to (a,b).
                case '0':
                case 'O': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(a, b));
                    break;
                case '1':
                // '1' and 'I' share one vertical stroke down the centre column c.
                case 'I': screenCanvas.AddLine(new Point(c, b), new Point(c, f));
                    break;
                // The path zigzags from top-left across, down the right side to the middle, back
                // left, down, and along the bottom.
                case '2': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLineTo(new Point(a, d));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(e, f));
                    break;
                // The top edge, right side and bottom edge form one path, with a separate middle
                // bar from (a,d) to (e,d).
                case '3': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLine(new Point(a, d), new Point(e, d));
                    break;
                // The left arm only reaches the middle row before turning right, and the right
                // side is a separate full-height stroke.
                case '4': screenCanvas.AddLine(new Point(a, b), new Point(a, d));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLine(new Point(e, b), new Point(e, f));
                    break;
                // '5' and 'S' share the mirror of '2': top right to left, down to the middle,
                // right, down, and back left along the bottom.
                case '5':
                case 'S': screenCanvas.AddLine(new Point(e, b), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(a, d));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(a, f));
                    break;
                // This is like '5', but the left side runs the full height and the path closes a
                // loop through (e,d) back to (a,d).
                case '6': screenCanvas.AddLine(new Point(e, b), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLineTo(new Point(a, d));
                    break;
                case '7': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, f));
                    break;
                // '8' and 'B' use the rectangle of '0' plus a middle bar.
                case '8':
                case 'B': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(a, b));
                    screenCanvas.AddLine(new Point(a, d), new Point(e, d));
                    break;
                // The top, right and bottom edges come first, then a separate path down the
                // upper-left side and along the middle bar.
                case '9': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLine(new Point(a, b), new Point(a, d));
                    screenCanvas.AddLineTo(new Point(e, d));
                    break;
                // Lowercase 'x' is a cross confined to the lower half, from row d to row f, unlike
                // the full-height 'X'.
                case 'x': screenCanvas.AddLine(new Point(a, d), new Point(e, f));
                    screenCanvas.AddLine(new Point(e, d), new Point(a, f));
                    break;
                // The sides rise from the bottom to the middle row and slant up to a peak at
                // (c,b), with a crossbar at row d.
                case 'A': screenCanvas.AddLine(new Point(a, f), new Point(a, d));
                    screenCanvas.AddLineTo(new Point(c, b));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLine(new Point(a, d), new Point(e, d));
                    break;
                case 'C': screenCanvas.AddLine(new Point(e, b), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(e, f));
                    break;
                // The top stops at c, and diagonals through (e,d) to (c,f) give the right side its
                // point.
                case 'D': screenCanvas.AddLine(new Point(a, b), new Point(c, b));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLineTo(new Point(c, f));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(a, b));
                    break;
                case 'E': screenCanvas.AddLine(new Point(e, b), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLine(new Point(a, d), new Point(e, d));
                    break;
                case 'F': screenCanvas.AddLine(new Point(e, b), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLine(new Point(a, d), new Point(e, d));
                    break;
                // The path ends with a short bar from the right edge in to the centre (c,d).
                case 'G': screenCanvas.AddLine(new Point(e, b), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLineTo(new Point(c, d));
                    break;
                case 'H': screenCanvas.AddLine(new Point(a, b), new Point(a, f));
                    screenCanvas.AddLine(new Point(e, b), new Point(e, f));
                    screenCanvas.AddLine(new Point(a, d), new Point(e, d));
                    break;
                // The stroke runs down the right side, along the bottom to the centre, then
                // diagonally up to the middle of the left side.
                case 'J': screenCanvas.AddLine(new Point(e, b), new Point(e, f));
                    screenCanvas.AddLineTo(new Point(c, f));
                    screenCanvas.AddLineTo(new Point(a, d));
                    break;
                // The arms meet the stem at (a,d), as one path from the top right in to that point
                // and out to the bottom right.
                case 'K': screenCanvas.AddLine(new Point(a, f), new Point(a, b));
                    screenCanvas.AddLine(new Point(e, b), new Point(a, d));
                    screenCanvas.AddLineTo(new Point(e, f));
                    break;
                case 'L': screenCanvas.AddLine(new Point(a, b), new Point(a, f));
                    screenCanvas.AddLineTo(new Point(e, f));
                    break;
                // 'M' dips to the cell centre (c,d) between its sides, and 'W' below rises to the
                // same point from the bottom.
                case 'M': screenCanvas.AddLine(new Point(a, f), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(c, d));
                    screenCanvas.AddLineTo(new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, f));
                    break;
                case 'N': screenCanvas.AddLine(new Point(a, f), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(e, b));
                    break;
                case 'P': screenCanvas.AddLine(new Point(a, f), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLineTo(new Point(a, d));
                    break;
                // This is the rectangle of '0' plus a tail from the centre to the bottom-right
                // corner.
                case 'Q': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(a, b));
                    screenCanvas.AddLine(new Point(c, d), new Point(e, f));
                    break;
                // This is the path of 'P' plus a leg from the middle of the left side to the
                // bottom right.
                case 'R': screenCanvas.AddLine(new Point(a, f), new Point(a, b));
                    screenCanvas.AddLineTo(new Point(e, b));
                    screenCanvas.AddLineTo(new Point(e, d));
                    screenCanvas.AddLineTo(new Point(a, d));
                    screenCanvas.AddLineTo(new Point(e, f));
                    break;
                case 'T': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLine(new Point(c, b), new Point(c, f));
                    break;
                case 'U': screenCanvas.AddLine(new Point(a, b), new Point(a, f));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(e, b));
                    break;
                // Two diagonals meet at the bottom centre (c,f).
                case 'V': screenCanvas.AddLine(new Point(a, b), new Point(c, f));
                    screenCanvas.AddLineTo(new Point(e, b));
                    break;
                case 'W': screenCanvas.AddLine(new Point(a, b), new Point(a, f));
                    screenCanvas.AddLineTo(new Point(c, d));
                    screenCanvas.AddLineTo(new Point(e, f));
                    screenCanvas.AddLineTo(new Point(e, b));
                    break;
                case 'X': screenCanvas.AddLine(new Point(a, b), new Point(e, f));
                    screenCanvas.AddLine(new Point(e, b), new Point(a, f));
                    break;
                // The arms meet at the centre (c,d), and a separate stem drops from there to the
                // bottom.
                case 'Y': screenCanvas.AddLine(new Point(a, b), new Point(c, d));
                    screenCanvas.AddLineTo(new Point(e, b));
                    screenCanvas.AddLine(new Point(c, d), new Point(c, f));
                    break;
                case 'Z': screenCanvas.AddLine(new Point(a, b), new Point(e, b));
                    screenCanvas.AddLineTo(new Point(a, f));
                    screenCanvas.AddLineTo(new Point(e, f));
                    break;
            }
            #endregion
        }
    }
}

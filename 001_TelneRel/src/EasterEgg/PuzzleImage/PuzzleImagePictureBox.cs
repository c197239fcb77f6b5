using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.PuzzleImage
{
    /// <summary>
    /// A sliding puzzle of ClassicImage cut into four by four tiles, one of them left out. The
    /// arrow keys slide a tile into the gap; Space shuffles again. Each tile shows its number in a
    /// corner, so the order can be read whatever the picture.
    /// </summary>
    internal class PuzzleImagePictureBox : PictureBox
    {
        private const int Size4 = 4;
        private readonly Random random = new Random();
        /// <summary>Which tile stands at each place, row by row; the gap is Size4 * Size4 - 1.</summary>
        private readonly int[] tiles = new int[Size4 * Size4];
        private Bitmap classicImage;

        public Bitmap ClassicImage
        {
            get { return classicImage; }
            set
            {
                classicImage = value;
                Shuffle();
            }
        }

        private bool Solved
        {
            get
            {
                for (int i = 0; i < tiles.Length; i++) if (tiles[i] != i) return false;
                return true;
            }
        }

        public PuzzleImagePictureBox()
        {
            DoubleBuffered = true;
            for (int i = 0; i < tiles.Length; i++) tiles[i] = i;
        }

        public void KeyPressedUp(KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Space) Shuffle();
            // An arrow slides the tile on that side of the gap the other way, into the gap.
            else if (e.KeyCode == Keys.Left) Slide(1, 0);
            else if (e.KeyCode == Keys.Right) Slide(-1, 0);
            else if (e.KeyCode == Keys.Up) Slide(0, 1);
            else if (e.KeyCode == Keys.Down) Slide(0, -1);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
            if (classicImage == null) return;
            Graphics g = pe.Graphics;
            float w = (float)Width / Size4, h = (float)Height / Size4;
            float sw = (float)classicImage.Width / Size4, sh = (float)classicImage.Height / Size4;
            using (Font font = new Font(FontFamily.GenericSansSerif, 10f, FontStyle.Bold))
                for (int place = 0; place < tiles.Length; place++)
                {
                    int tile = tiles[place];
                    RectangleF to = new RectangleF(place % Size4 * w, place / Size4 * h, w, h);
                    if (tile == tiles.Length - 1 && !Solved)
                    {
                        g.FillRectangle(Brushes.Black, to);
                        continue;
                    }
                    g.DrawImage(classicImage, to, new RectangleF(tile % Size4 * sw, tile / Size4 * sh, sw, sh), GraphicsUnit.Pixel);
                    g.DrawRectangle(Pens.Black, to.X, to.Y, to.Width, to.Height);
                    g.DrawString((tile + 1).ToString(), font, Brushes.Red, to.X + 3, to.Y + 3);
                }
            if (Solved)
                using (Font font = new Font(FontFamily.GenericSansSerif, 20f, FontStyle.Bold))
                    g.DrawString("SOLVED - Space: again", font, Brushes.Red, 10, Height / 2 - 15);
        }

        /// <summary>Moves the tile at the gap plus (dx, dy), when there is one, into the gap.</summary>
        private bool Slide(int dx, int dy)
        {
            int gap = Array.IndexOf(tiles, tiles.Length - 1);
            int x = gap % Size4 + dx, y = gap / Size4 + dy;
            if (x < 0 || x >= Size4 || y < 0 || y >= Size4) return false;
            tiles[gap] = tiles[y * Size4 + x];
            tiles[y * Size4 + x] = tiles.Length - 1;
            return true;
        }

        /// <summary>Shuffles by random slides from the solved order, so the puzzle can always be solved.</summary>
        private void Shuffle()
        {
            for (int i = 0; i < tiles.Length; i++) tiles[i] = i;
            for (int moves = 0; moves < 300 || Solved; moves++)
            {
                int way = random.Next(4);
                Slide(way == 0 ? 1 : way == 1 ? -1 : 0, way == 2 ? 1 : way == 3 ? -1 : 0);
            }
            Invalidate();
        }
    }
}

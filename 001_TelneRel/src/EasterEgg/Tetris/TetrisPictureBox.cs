using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Tetris
{
    /// <summary>
    /// The game: a well ten cells wide and twenty deep, the seven tetrominoes falling one at a time.
    /// Left and Right move the piece, Up turns it, Down drops it a row, Space drops it to the
    /// bottom; each full row clears. Enter starts a new game once one is over, P pauses.
    /// </summary>
    internal class TetrisPictureBox : PictureBox
    {
        internal const int Columns = 10, Rows = 20;

        /// <summary>The seven pieces as cells (column, row) of a 4x4 box.</summary>
        private static readonly Point[][] Shapes =
        {
            new[] { new Point(0, 1), new Point(1, 1), new Point(2, 1), new Point(3, 1) }, // I
            new[] { new Point(1, 0), new Point(2, 0), new Point(1, 1), new Point(2, 1) }, // O
            new[] { new Point(1, 0), new Point(0, 1), new Point(1, 1), new Point(2, 1) }, // T
            new[] { new Point(1, 0), new Point(2, 0), new Point(0, 1), new Point(1, 1) }, // S
            new[] { new Point(0, 0), new Point(1, 0), new Point(1, 1), new Point(2, 1) }, // Z
            new[] { new Point(0, 0), new Point(0, 1), new Point(1, 1), new Point(2, 1) }, // J
            new[] { new Point(2, 0), new Point(0, 1), new Point(1, 1), new Point(2, 1) }  // L
        };
        private static readonly Color[] Colours = { Color.Black, Color.Cyan, Color.Yellow, Color.Purple, Color.LimeGreen, Color.Red, Color.Blue, Color.Orange };

        private readonly Random random = new Random();
        private readonly Timer timer = new Timer();

        /// <summary>Each cell of the well: 0 empty, else the colour number of the piece that left it.</summary>
        internal int[,] Grid = new int[Rows, Columns];
        /// <summary>The falling piece: its cells, its colour number and where its box stands.</summary>
        internal Point[] Piece;
        internal int PieceColour;
        internal Point Position;
        internal int Score, Lines;
        internal bool Over, Paused;

        public TetrisPictureBox()
        {
            DoubleBuffered = true;
            timer.Tick += (s, e) => Step();
            NewGame();
        }

        /// <summary>The keys the form hands on; the game takes them in place of the control's own event.</summary>
        public new void KeyDown(KeyEventArgs e)
        {
            if (Over)
            {
                if (e.KeyCode == Keys.Enter) NewGame();
                return;
            }
            if (e.KeyCode == Keys.P) Paused = !Paused;
            if (Paused) { Invalidate(); return; }
            switch (e.KeyCode)
            {
                case Keys.Left: Move(Piece, -1, 0); break;
                case Keys.Right: Move(Piece, 1, 0); break;
                case Keys.Down: Step(); break;
                case Keys.Up: Move(Rotate(Piece), 0, 0); break;
                case Keys.Space:
                    while (Move(Piece, 0, 1)) { }
                    Step();
                    break;
            }
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
            Graphics g = pe.Graphics;
            int cell = Math.Max(4, Math.Min((Height - 10) / Rows, (Width - 160) / Columns));
            Rectangle well = new Rectangle(10, 5, cell * Columns, cell * Rows);
            g.FillRectangle(Brushes.Black, well);
            for (int r = 0; r < Rows; r++)
                for (int c = 0; c < Columns; c++)
                    if (Grid[r, c] != 0) DrawCell(g, well, cell, c, r, Grid[r, c]);
            if (!Over)
                foreach (Point p in Piece) DrawCell(g, well, cell, Position.X + p.X, Position.Y + p.Y, PieceColour);
            g.DrawRectangle(Pens.Gray, well);
            string text = "TETRIS\n\nScore " + Score + "\nLines " + Lines + "\n\n" + (Over ? "GAME OVER\nEnter: new game" : Paused ? "PAUSED" : "P: pause");
            using (Font font = new Font(FontFamily.GenericMonospace, 11f, FontStyle.Bold))
                g.DrawString(text, font, Brushes.Black, well.Right + 10, well.Top);
        }

        protected override void Dispose(bool disposing)
        {
            timer.Dispose();
            base.Dispose(disposing);
        }

        private void NewGame()
        {
            Grid = new int[Rows, Columns];
            Score = Lines = 0;
            Over = Paused = false;
            Spawn();
            timer.Interval = 500;
            timer.Start();
            Invalidate();
        }

        private void Spawn()
        {
            int shape = random.Next(Shapes.Length);
            Piece = Shapes[shape];
            PieceColour = shape + 1;
            Position = new Point(Columns / 2 - 2, 0);
            if (!Fits(Piece, Position))
            {
                Over = true;
                timer.Stop();
            }
        }

        /// <summary>One row down; a piece that can go no further stays, full rows clear, the next one comes.</summary>
        private void Step()
        {
            if (Over || Paused) return;
            if (!Move(Piece, 0, 1))
            {
                foreach (Point p in Piece) Grid[Position.Y + p.Y, Position.X + p.X] = PieceColour;
                ClearRows();
                Spawn();
            }
            Invalidate();
        }

        private void ClearRows()
        {
            int cleared = 0;
            for (int r = Rows - 1; r >= 0; r--)
            {
                bool full = true;
                for (int c = 0; c < Columns && full; c++) full = Grid[r, c] != 0;
                if (!full) continue;
                for (int above = r; above > 0; above--)
                    for (int c = 0; c < Columns; c++) Grid[above, c] = Grid[above - 1, c];
                for (int c = 0; c < Columns; c++) Grid[0, c] = 0;
                cleared++;
                r++;
            }
            Lines += cleared;
            Score += new[] { 0, 100, 300, 500, 800 }[cleared];
            timer.Interval = Math.Max(100, 500 - Lines / 10 * 50);
        }

        /// <summary>Moves (or turns) the piece when it fits there.</summary>
        private bool Move(Point[] piece, int dx, int dy)
        {
            Point to = new Point(Position.X + dx, Position.Y + dy);
            if (!Fits(piece, to)) return false;
            Piece = piece;
            Position = to;
            return true;
        }

        private bool Fits(Point[] piece, Point at)
        {
            foreach (Point p in piece)
            {
                int c = at.X + p.X, r = at.Y + p.Y;
                if (c < 0 || c >= Columns || r < 0 || r >= Rows || Grid[r, c] != 0) return false;
            }
            return true;
        }

        /// <summary>The piece turned a quarter clockwise in its 4x4 box (the square stays as it is).</summary>
        private Point[] Rotate(Point[] piece)
        {
            if (PieceColour == 2) return piece;
            Point[] turned = new Point[piece.Length];
            int size = PieceColour == 1 ? 4 : 3;
            for (int i = 0; i < piece.Length; i++) turned[i] = new Point(size - 1 - piece[i].Y, piece[i].X);
            return turned;
        }

        private static void DrawCell(Graphics g, Rectangle well, int cell, int c, int r, int colour)
        {
            Rectangle box = new Rectangle(well.X + c * cell, well.Y + r * cell, cell - 1, cell - 1);
            using (SolidBrush brush = new SolidBrush(Colours[colour])) g.FillRectangle(brush, box);
        }
    }
}

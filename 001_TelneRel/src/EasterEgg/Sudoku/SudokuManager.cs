using System;
using System.Drawing;

namespace TelneRel.EasterEgg.Sudoku
{
    /// <summary>
    /// The game behind the sudoku box: it makes a puzzle with one solution, takes the player's
    /// digits in the selected square, solves a square or the whole puzzle, and draws the board.
    /// </summary>
    class SudokuManager : IDisposable
    {
        public delegate void SudokuEvent2();

        /// <summary>Which ways of solving may be used; the search tries every digit that fits.</summary>
        public enum SolveMethods { All }

        public event SudokuEvent2 RequestRepaint;

        private readonly Random random = new Random();
        /// <summary>The digits on the board (0 empty) and which of them the puzzle gave.</summary>
        internal int[,] Values = new int[9, 9];
        internal bool[,] Given = new bool[9, 9];
        private Point selected = new Point(-1, -1);
        private Size size = new Size(300, 300);

        /// <summary>A new puzzle: a full random grid, then squares taken away while one solution is left.</summary>
        public void GenerateGame()
        {
            Values = new int[9, 9];
            Fill(Values);
            int[] order = new int[81];
            for (int i = 0; i < 81; i++) order[i] = i;
            for (int i = 80; i > 0; i--) { int j = random.Next(i + 1); int t = order[i]; order[i] = order[j]; order[j] = t; }
            foreach (int cell in order)
            {
                int r = cell / 9, c = cell % 9, kept = Values[r, c];
                Values[r, c] = 0;
                if (CountSolutions((int[,])Values.Clone(), 2) != 1) Values[r, c] = kept;
            }
            Given = new bool[9, 9];
            for (int r = 0; r < 9; r++)
                for (int c = 0; c < 9; c++) Given[r, c] = Values[r, c] != 0;
            selected = new Point(-1, -1);
            Repaint();
        }

        /// <summary>A digit typed goes into the selected square, unless the puzzle gave that square.</summary>
        public void KeyPress(char key)
        {
            if (!isSelected() || key < '1' || key > '9' || Given[selected.Y, selected.X]) return;
            Values[selected.Y, selected.X] = key - '0';
        }

        public void Deselect() { selected = new Point(-1, -1); }

        public void DeleteCurrentSquare()
        {
            if (isSelected() && !Given[selected.Y, selected.X]) Values[selected.Y, selected.X] = 0;
        }

        public bool isSelected() { return selected.X >= 0; }

        /// <summary>Selects the square under the point; a point off the board selects none.</summary>
        public void SetLocation(Point location)
        {
            Rectangle board = Board();
            int cell = board.Width / 9;
            int c = (location.X - board.X) / cell, r = (location.Y - board.Y) / cell;
            selected = location.X < board.X || location.Y < board.Y || c > 8 || r > 8 ? new Point(-1, -1) : new Point(c, r);
        }

        /// <summary>Whether the digits now on the board still lead to a solution.</summary>
        public bool checkSolvable(SolveMethods methods)
        {
            return CountSolutions((int[,])Values.Clone(), 1) == 1;
        }

        /// <summary>Fills the selected square with the digit the solution has there.</summary>
        public void SolveStep(SolveMethods methods)
        {
            int[,] solution = (int[,])Values.Clone();
            if (!isSelected() || Values[selected.Y, selected.X] != 0 || !Solve(solution)) return;
            Values[selected.Y, selected.X] = solution[selected.Y, selected.X];
            Repaint();
        }

        public void SolvePuzzle(SolveMethods methods)
        {
            int[,] solution = (int[,])Values.Clone();
            if (!Solve(solution)) return;
            Values = solution;
            Repaint();
        }

        public void Resize(Size newSize) { size = newSize; }

        /// <summary>
        /// The board at the offset: given digits in black, the player's in blue, a digit that
        /// clashes with another in its row, column or box in red, the selected square in yellow.
        /// </summary>
        public void Draw(Graphics g, int offset)
        {
            Rectangle board = Board();
            board.Offset(offset, offset);
            int cell = board.Width / 9;
            g.FillRectangle(Brushes.White, board);
            bool full = true;
            using (Font font = new Font(FontFamily.GenericSansSerif, Math.Max(6f, cell * 0.45f), FontStyle.Bold))
            using (StringFormat centre = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                for (int r = 0; r < 9; r++)
                    for (int c = 0; c < 9; c++)
                    {
                        Rectangle square = new Rectangle(board.X + c * cell, board.Y + r * cell, cell, cell);
                        if (selected == new Point(c, r)) g.FillRectangle(Brushes.LightYellow, square);
                        g.DrawRectangle(Pens.Gray, square);
                        int v = Values[r, c];
                        full &= v != 0;
                        if (v == 0) continue;
                        Brush brush = !Fits(Values, r, c, v) ? Brushes.Red : Given[r, c] ? Brushes.Black : Brushes.Blue;
                        g.DrawString(v.ToString(), font, brush, square, centre);
                    }
            using (Pen thick = new Pen(Color.Black, 3))
                for (int i = 0; i <= 3; i++)
                {
                    g.DrawLine(thick, board.X + i * 3 * cell, board.Y, board.X + i * 3 * cell, board.Y + 9 * cell);
                    g.DrawLine(thick, board.X, board.Y + i * 3 * cell, board.X + 9 * cell, board.Y + i * 3 * cell);
                }
            string help = full && checkSolvable(SolveMethods.All) ? "SOLVED!\nSpace: new game" : "Click a square, type 1-9\nDel clears, Esc deselects\nRight click: solve\nSpace: new game";
            using (Font font = new Font(FontFamily.GenericSansSerif, 10f))
                g.DrawString(help, font, Brushes.Black, board.Right + 10 + offset, board.Y);
        }

        public void Dispose()
        {
            RequestRepaint = null;
        }

        private Rectangle Board()
        {
            int cell = Math.Max(10, (Math.Min(size.Width - 160, size.Height) - 10) / 9);
            return new Rectangle(5, 5, cell * 9, cell * 9);
        }

        private void Repaint()
        {
            if (RequestRepaint != null) RequestRepaint();
        }

        /// <summary>Whether v may stand at r, c: no other square of its row, column or box has it.</summary>
        private static bool Fits(int[,] grid, int r, int c, int v)
        {
            for (int i = 0; i < 9; i++)
            {
                if (i != c && grid[r, i] == v) return false;
                if (i != r && grid[i, c] == v) return false;
                int br = r / 3 * 3 + i / 3, bc = c / 3 * 3 + i % 3;
                if ((br != r || bc != c) && grid[br, bc] == v) return false;
            }
            return true;
        }

        /// <summary>Fills the grid with a random complete solution.</summary>
        private bool Fill(int[,] grid)
        {
            for (int cell = 0; cell < 81; cell++)
            {
                int r = cell / 9, c = cell % 9;
                if (grid[r, c] != 0) continue;
                int start = random.Next(9);
                for (int k = 0; k < 9; k++)
                {
                    int v = (start + k) % 9 + 1;
                    if (!Fits(grid, r, c, v)) continue;
                    grid[r, c] = v;
                    if (Fill(grid)) return true;
                }
                grid[r, c] = 0;
                return false;
            }
            return true;
        }

        /// <summary>Solves the grid in place; false when it has no solution.</summary>
        internal static bool Solve(int[,] grid)
        {
            return CountSolutions(grid, 1, true) > 0;
        }

        /// <summary>How many solutions the grid has, counting no further than limit.</summary>
        internal static int CountSolutions(int[,] grid, int limit)
        {
            return CountSolutions(grid, limit, false);
        }

        private static int CountSolutions(int[,] grid, int limit, bool keep)
        {
            for (int r = 0; r < 9; r++)
                for (int c = 0; c < 9; c++)
                    if (grid[r, c] != 0 && !Fits(grid, r, c, grid[r, c])) return 0;
            return Search(grid, limit, keep);
        }

        /// <summary>Tries the digits of the empty square with the fewest of them, and goes on from there.</summary>
        private static int Search(int[,] grid, int limit, bool keep)
        {
            int br = -1, bc = -1, best = 10;
            for (int r = 0; r < 9 && best > 1; r++)
                for (int c = 0; c < 9; c++)
                {
                    if (grid[r, c] != 0) continue;
                    int n = 0;
                    for (int v = 1; v <= 9; v++) if (Fits(grid, r, c, v)) n++;
                    if (n < best) { best = n; br = r; bc = c; }
                }
            if (br < 0) return 1;
            int found = 0;
            for (int v = 1; v <= 9 && found < limit; v++)
            {
                if (!Fits(grid, br, bc, v)) continue;
                grid[br, bc] = v;
                found += Search(grid, limit - found, keep);
                if (keep && found > 0) return found;
            }
            grid[br, bc] = 0;
            return found;
        }
    }
}

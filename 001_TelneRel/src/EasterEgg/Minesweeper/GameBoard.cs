using System;
using System.Collections.Generic;
using System.Linq;

namespace TelneRel.EasterEgg.Minesweeper
{
    /// <summary>
    /// The minefield: width by height panels, counted from 1, row by row. The mines are laid at
    /// the first move, away from the first panel revealed.
    /// </summary>
    internal class GameBoard
    {
        public int Width { get; private set; }
        public int Height { get; private set; }
        public int MineCount { get; private set; }
        public List<Panel> Panels { get; private set; }
        public GameStatus Status { get; private set; }

        public GameBoard(int width, int height, int mines)
        {
            Width = width;
            Height = height;
            MineCount = mines;
            Panels = new List<Panel>();
            for (int y = 1; y <= height; y++)
                for (int x = 1; x <= width; x++)
                    Panels.Add(new Panel(Panels.Count + 1, x, y));
            Status = GameStatus.InProgress;
        }

        /// <summary>
        /// Lays the mines at random, none on the panel at x, y nor around it, so that the first
        /// reveal opens an area; then counts each panel's neighbouring mines.
        /// </summary>
        public void FirstMove(int x, int y, Random rand)
        {
            List<Panel> free = Panels.Where(p => Math.Abs(p.X - x) > 1 || Math.Abs(p.Y - y) > 1).ToList();
            for (int i = 0; i < MineCount && free.Count > 0; i++)
            {
                int index = rand.Next(free.Count);
                free[index].IsMine = true;
                free.RemoveAt(index);
            }
            foreach (Panel p in Panels)
                p.AdjacentMines = Neighbours(p.X, p.Y).Count(n => n.IsMine);
        }

        /// <summary>
        /// Reveals the panel: a mine loses the game and shows every mine; a panel with no mine
        /// around it opens its neighbours too. The game is won once every other panel is revealed.
        /// </summary>
        public void RevealPanel(int x, int y)
        {
            Panel panel = Get(x, y);
            if (panel == null || panel.IsRevealed || panel.IsFlagged || Status != GameStatus.InProgress) return;
            if (panel.IsMine)
            {
                foreach (Panel mine in Panels.Where(p => p.IsMine)) mine.IsRevealed = true;
                Status = GameStatus.Failed;
                return;
            }
            Stack<Panel> open = new Stack<Panel>();
            open.Push(panel);
            while (open.Count > 0)
            {
                Panel p = open.Pop();
                if (p.IsRevealed || p.IsFlagged) continue;
                p.IsRevealed = true;
                if (p.AdjacentMines == 0)
                    foreach (Panel n in Neighbours(p.X, p.Y)) open.Push(n);
            }
            if (Panels.All(p => p.IsMine || p.IsRevealed)) Status = GameStatus.Completed;
        }

        /// <summary>Puts a flag on a hidden panel, or takes it off.</summary>
        public void FlagPanel(int x, int y)
        {
            Panel panel = Get(x, y);
            if (panel == null || panel.IsRevealed || Status != GameStatus.InProgress) return;
            panel.IsFlagged = !panel.IsFlagged;
        }

        private Panel Get(int x, int y)
        {
            if (x < 1 || x > Width || y < 1 || y > Height) return null;
            return Panels[(y - 1) * Width + (x - 1)];
        }

        private IEnumerable<Panel> Neighbours(int x, int y)
        {
            for (int j = y - 1; j <= y + 1; j++)
                for (int i = x - 1; i <= x + 1; i++)
                    if ((i != x || j != y) && Get(i, j) != null) yield return Get(i, j);
        }
    }
}

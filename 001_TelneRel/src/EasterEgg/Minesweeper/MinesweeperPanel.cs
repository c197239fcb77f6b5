/*
 * Shows a Minesweeper board as a 34 by 17 grid of 16-pixel tiles. Number keys pick a level,
 * left-click reveals a tile and right-click flags one. The first reveal after a level is chosen
 * calls FirstMove with the shared Random before RevealPanel runs. When OnPaint sees that the board
 * is no longer in progress, it calls Finish. Finish marks wrong flags, sets the win or lose text
 * and re-enables level selection. The next click clears the board and shows the level menu again.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Minesweeper
{
    internal class MinesweeperPanel : System.Windows.Forms.Panel
    {
        #region Variables

        private GameBoard board = null;
        private Random rand = null;
        /// <summary>
        /// Board size in tiles; Initialize casts both values to int, so 17.25 becomes 17 rows.
        /// </summary>
        private float width = 34;
        private float height = 17.25f;
        /// <summary>
        /// Set again by Finish and cleared by the first reveal, so it gates both FirstMove and
        /// level selection in KeyPressedUp.
        /// </summary>
        private bool firstMove = true;
        private bool isEnded = false;
        /// <summary>
        /// Keys are the adjacent-mine counts "0" to "8" plus the letters U, F, M and X; OnPaint
        /// looks tiles up by these strings.
        /// </summary>
        private Dictionary<string, Image> panelViews = new Dictionary<string, Image>();
        private string statusMessage = String.Empty;

        #endregion
        #region Constructor

        public MinesweeperPanel()
        {
            // Setting the style
            this.SetStyle(ControlStyles.UserPaint, true);
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.DoubleBuffer, true);

            // Initializing random
            rand = new Random(DateTime.UtcNow.Millisecond);

            // Loading all images
            panelViews.Add("0", Helpers.StringToImage(Helpers.Zero));
            panelViews.Add("1", Helpers.StringToImage(Helpers.One));
            panelViews.Add("2", Helpers.StringToImage(Helpers.Two));
            panelViews.Add("3", Helpers.StringToImage(Helpers.Three));
            panelViews.Add("4", Helpers.StringToImage(Helpers.Four));
            panelViews.Add("5", Helpers.StringToImage(Helpers.Five));
            panelViews.Add("6", Helpers.StringToImage(Helpers.Six));
            panelViews.Add("7", Helpers.StringToImage(Helpers.Seven));
            panelViews.Add("8", Helpers.StringToImage(Helpers.Eight));

            panelViews.Add("U", Helpers.StringToImage(Helpers.Unknown));
            panelViews.Add("F", Helpers.StringToImage(Helpers.Flag));
            panelViews.Add("M", Helpers.StringToImage(Helpers.Mine));
            panelViews.Add("X", Helpers.StringToImage(Helpers.Wrong));

            // While this text is non-empty, OnPaint draws it centred over the panel.
            statusMessage = "MINESWEEPER" + Environment.NewLine + "Please, choose the level:" + Environment.NewLine + "0: Easy   1: Medium   2: Hard";

            this.Font = new Font(FontFamily.GenericMonospace, 18, FontStyle.Bold);
        }

        #endregion
        #region Methods

        public void Initialize(int level)
        {
            // Level 0 gives 32 mines and level 1 gives 64; any other value, not only 2, gives 128.
            int mines = level == 0 ? 32 : (level == 1 ? 64 : 128);
            board = new GameBoard((int)width, (int)height, mines);
            statusMessage = String.Empty;
            isEnded = false;
            this.Invalidate();
        }

        public void RevealPanel(int x, int y)
        {
            if (board == null)
                return;

            // Runs on the first reveal of each game, before the cell is revealed, so FirstMove can
            // act on the chosen cell.
            if (firstMove)
            {
                firstMove = false;
                board.FirstMove(x, y, rand);
            }

            board.RevealPanel(x, y);
        }

        public void Finish()
        {
            if (board == null)
                return;

            // Revealing wrongly flagged cells
            IEnumerable<Panel> wronLypositioned = board.Panels.Where(x => x.IsFlagged && !x.IsMine);
            // Revealing a flagged non-mine makes OnPaint draw it with the "X" image instead of the
            // flag.
            foreach (Panel p in wronLypositioned)
            {
                p.IsRevealed = true;
            }

            // Showing a message
            if (board.Status == GameStatus.Failed)
                statusMessage = "You lose!";
            else if (board.Status == GameStatus.Completed)
                statusMessage = "You win!";

            // Resetting firstMove lets KeyPressedUp accept a level key again, and the next game
            // gets its own FirstMove call.
            isEnded = true;
            firstMove = true;

            this.Invalidate();
        }

        #endregion
        #region Overrides

        protected override void Dispose(bool disposing)
        {
            foreach (Image img in panelViews.Values)
                img.Dispose();
            base.Dispose(disposing);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            // Each tile is 16 pixels; OnMouseClick uses the same size to turn a click into tile
            // coordinates.
            int borderOffset = 16;

            if (board != null && board.Panels != null)
            {
                int left = 0, top = 0;
                for (int i = 0; i < board.Panels.Count; i++)
                {
                    Panel p = board.Panels[i];
                    Image toBePainted = null;

                    // Setting the column offset
                    if (p.X == 1)
                        left = 0;

                    // Determine the image to be painted
                    if (p.IsFlagged)
                    {
                        // Determine if the flag is correct or wrong
                        if (p.IsRevealed && !p.IsMine)
                            toBePainted = panelViews["X"];
                        else
                            toBePainted = panelViews["F"];
                    }
                    else if (!p.IsRevealed)
                    {
                        toBePainted = panelViews["U"];
                    }
                    else if (p.IsRevealed && !p.IsMine)
                    {
                        toBePainted = panelViews[p.AdjacentMines.ToString()];
                    }
                    else if (p.IsRevealed && p.IsMine)
                    {
                        toBePainted = panelViews["M"];
                    }
                    else
                        continue;

                    // Tile coordinates start at 1, so tile (1,1) is drawn at pixel (0,0) and tile
                    // (3,2) at (32,16).
                    left = (p.X - 1) * borderOffset;
                    top = (p.Y - 1) * borderOffset;
                    e.Graphics.DrawImage(toBePainted, new PointF(left, top));
                }

                // Finishing the game under certain conditions
                if (board.Status != GameStatus.InProgress)
                    Finish();
            }

            // Showing a message
            if (!String.IsNullOrEmpty(statusMessage))
            {
                using (StringFormat f = new StringFormat())
                {
                    f.Alignment = StringAlignment.Center;
                    f.LineAlignment = StringAlignment.Center;
                    e.Graphics.DrawString(statusMessage, this.Font, Brushes.Black, new RectangleF(0, 0, this.Width, this.Height), f);
                }
            }
        }

        public void KeyPressedUp(KeyEventArgs e)
        {
            // Level keys are ignored once a game has had its first reveal; they work again only
            // after Finish.
            if (!firstMove)
                return;

            if (e.KeyData == Keys.D0 || e.KeyData == Keys.NumPad0)
                Initialize(0);
            else if (e.KeyData == Keys.D1 || e.KeyData == Keys.NumPad1)
                Initialize(1);
            else if (e.KeyData == Keys.D2 || e.KeyData == Keys.NumPad2)
                Initialize(2);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);

            if (board == null)
                return;

            if (isEnded)
            {
                board = null;
                statusMessage = "MINESWEEPER" + Environment.NewLine + "Please, choose the level:" + Environment.NewLine + "0: Easy   1: Medium   2: Hard";
            }
            else
            {
                // Uses the same 16-pixel grid and 1-based coordinates as OnPaint; a click at pixel
                // x=40 lands in column 40/16+1 = 3.
                int x = e.X / 16 + 1;
                int y = e.Y / 16 + 1;

                if (e.Button == MouseButtons.Left)
                    RevealPanel(x, y);
                else if (e.Button == MouseButtons.Right)
                    board.FlagPanel(x, y);

                this.Invalidate();
            }
        }

        #endregion
    }

    /// <summary>
    /// State of a single board cell; X and Y are the 1-based grid coordinates used for drawing and
    /// click mapping.
    /// </summary>
    internal class Panel
    {
        #region Properties
        public int ID { get; set; }
        public int X { get; set; }
        public int Y { get; set; }
        public bool IsMine { get; set; }
        public int AdjacentMines { get; set; }
        public bool IsRevealed { get; set; }
        public bool IsFlagged { get; set; }
        #endregion

        public Panel(int id, int x, int y)
        {
            ID = id;
            X = x;
            Y = y;
        }
    }
}

/*
 * Draws either a difficulty menu or an 8x8 chess board with two clocks and a trimmed move log
 * inside a PictureBox, and passes board events out through callbacks. While restart is set,
 * painting shows the menu. A digit key sets the AI depth and starts a game when needed. A left
 * click is mapped to a square, the moves ChessGame offers for it are tinted, and a right click
 * drops the game. SetBoard and SetPiece push piece images onto the squares and marshal calls from
 * other threads to the UI thread. A WinForms timer advances the clock of the side to move.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Threading;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;

namespace TelneRel.EasterEgg.Chess
{
    internal class ChessPictureBox : PictureBox, UIBoard
    {
        ChessGame chess;

        /// <summary>
        /// One displayed square: its pixel rectangle, its base and highlight colours, and the piece
        /// image drawn over it.
        /// </summary>
        private class PieceBox
        {
            public Color BackColor
            {
                get;
                set;
            }
            public Color ActionColor
            {
                get;
                set;
            }

            public int X
            {
                get;
                set;
            }
            public int Y
            {
                get;
                set;
            }
            public int Width
            {
                get;
                set;
            }
            public int Height
            {
                get;
                set;
            }
            public Image Image
            {
                get;
                set;
            }

            public Rectangle Area
            {
                get { return new Rectangle(X, Y, Width, Height); }
            }
            public Rectangle ActionArea
            {
                // Inset by 3 pixels on each side, so a 50x50 square gets a 44x44 highlight framed
                // by 3 pixels of BackColor.
                get { return new Rectangle(X + 3, Y + 3, Width - 6, Height - 6); }
            }

            public void Dispose()
            { 
                if (Image != null) Image.Dispose(); 
                Image = null;
            }
        }

        const int PADDING = 3;

        /// <summary>
        /// Indexed as Board[rank][file]. ResizeBoard lays row 0 out at the bottom, and SetPiece
        /// writes to Board[number][letter].
        /// </summary>
        PieceBox[][] Board;

        System.Windows.Forms.Timer timer;

        #region START_MENU

        bool m_aigame = false;
        public bool AIGame { get { return m_aigame; } set { m_aigame = value; } }

        string message = Environment.NewLine + "CHESS" + Environment.NewLine + Environment.NewLine + Environment.NewLine + Environment.NewLine + "1. Beginner" + Environment.NewLine + "2. Easy" + Environment.NewLine + "3. Hard";

        /// <summary>
        /// When true, the menu is painted instead of the board. A digit key clears it; a right
        /// click, or a click after checkmate, sets it again.
        /// </summary>
        bool restart = true;
        /// <summary>
        /// Move log drawn beside the board and kept to its last 280 characters by LogMove.
        /// </summary>
        StringBuilder txtLog = new StringBuilder();
        string lblWhiteTime = string.Empty;
        string lblBlackTime = string.Empty;

        bool m_manualBoard = false;
        bool m_finalizedBoard = false;
        /// <summary>
        /// While ManualBoard is set and FinalizedBoard is not, clicks place CurrentPiece for
        /// ManualPlayer instead of selecting moves.
        /// </summary>
        public bool ManualBoard { get { return m_manualBoard; } set { m_manualBoard = value; } }
        public bool FinalizedBoard { get { return m_finalizedBoard; } set { m_finalizedBoard = value; } }

        Player m_manualPlayer = Player.WHITE;
        public Player ManualPlayer { get { return m_manualPlayer; } set { m_manualPlayer = value; } }
        Piece m_manualPiece = Piece.PAWN;
        public Piece CurrentPiece { get { return m_manualPiece; } set { m_manualPiece = value; } }

        #endregion


        /// <summary>
        /// Each callback is raised only when a handler is attached, so the control also works when
        /// no host listens.
        /// </summary>
        public event SetTurnCallback OnSetTurn;
        public delegate void SetTurnCallback(Player p);
        public event LogMoveCallback OnLogMove;
        public delegate void LogMoveCallback(string move);
        public event SetStatusCallback OnSetStatus;
        public delegate void SetStatusCallback(bool thinking, string message);
        public event BoardClickCallback OnBoardClick;
        public delegate void BoardClickCallback();

        /// <summary>
        /// Chooses which clock timer_Tick advances. SetTurn updates it only outside manual setup.
        /// </summary>
        Player currentPlayer = Player.WHITE;
        RectangleF timersArea = RectangleF.Empty;
        RectangleF movesArea = RectangleF.Empty;

        Canvas graphics = new Canvas();

        TimeSpan m_whiteTime = new TimeSpan(0);
        TimeSpan m_blackTime = new TimeSpan(0);

        public ChessPictureBox()
        {
            // The squares exist from construction, but their sizes come later from ResizeBoard.
            CreateBoard();

            timer = new System.Windows.Forms.Timer();
            timer.Tick += timer_Tick;
        }

        void CreateBoard()
        {
            Board = new PieceBox[8][];
            for (int i = 0; i < 8; i++)
            {
                Board[i] = new PieceBox[8];
                for (int j = 0; j < 8; j++)
                {
                    Board[i][j] = new PieceBox();
                    // Squares whose indices add up to an even number are dark, so Board[0][0] is
                    // dark. BoardClick repeats this rule when it clears highlights.
                    Board[i][j].BackColor = ((j + i) % 2 == 0) ? Color.DarkGray : Color.White;
                    Board[i][j].ActionColor = Color.Empty;
                }
            }
        }

        void DisposeBoard()
        {
            if (Board == null) return;

            for (int i = 0; i < 8; i++)
            {
                for (int j = 0; j < 8; j++)
                {
                    Board[i][j].Dispose();
                }
            }
            // With Board null, drawing, layout and hit-testing all return early after disposal.
            Board = null;
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);

            // Layout depends on FontHeight and the client size, so it is computed here as well as
            // on every resize.
            ResizeBoard();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

            if (restart)
            {
                DrawMessage(pe.Graphics);
            }
            else
            {
                DrawTexts(pe.Graphics);
                DrawBoard(pe.Graphics);
            }
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);

            if (e.Button == MouseButtons.Left)
            {
                PieceBox pbox = FindPieceBox(e.Location);
                if (pbox == null) return;

                BoardClick(pbox);

                pbox = null;
            }
            else if (e.Button == MouseButtons.Right)
            {
                // With no game left, the next digit key starts a fresh one through KeyPressedUp.
                restart = true;
                chess = null;

                this.Invalidate();
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            ResizeBoard();
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);

            if (timer != null)
            {
                // The timer is unhooked before it is disposed, so no tick reaches a disposed
                // control. DisposeBoard then releases the square images.
                timer.Tick -= timer_Tick;
                timer.Dispose();
                timer = null;
            }

            DisposeBoard();
        }

        /// <summary>
        /// Only the top-row keys 1, 2 and 3 act. They set the AI depth and hide the menu. A
        /// one-player game starts only if there is no game or the last one ended in checkmate;
        /// otherwise the running game continues at the new depth.
        /// </summary>
        public void KeyPressedUp(KeyEventArgs e)
        {
            int level = 0;
            if (e.KeyCode == Keys.D1) level = 1;
            else if (e.KeyCode == Keys.D2) level = 2;
            else if (e.KeyCode == Keys.D3) level = 3;

            if (level > 0)
            {
                Difficulty(level);

                restart = false;
                if (chess == null || IsCheckmate) NewGame(1);

                this.Invalidate();
            }
        }

        public void NewGame(int nPlayers)
        {
            // For a manual board, Stop is skipped because its ResetBoard call would wipe the
            // placed pieces.
            if(!ManualBoard) Stop();

            // A game with zero players is AI-only, and for it the first AI move is launched at
            // once.
            m_aigame = nPlayers == 0;
            chess = new ChessGame(this, nPlayers, !m_manualBoard);

            SetTurn(Player.WHITE);
            SetStatus(false, "White's turn");
            // Both clocks are zeroed here. The timer is restarted below only when the game is not
            // a manual setup.
            StopTimer();

            if (ManualBoard)
            {
                SetStatus(false, "You may now place pieces via the menu.");
            }
            else
            {
                SetStatus(false, "White's Turn");
                if (AIGame)
                {
                    FiresAI();
                }
                timer.Start();
            }
        }

        public void ResetBoard()
        {
            // Tells a running AI search to stop before the game it works on is discarded.
            AI.STOP = true;
            chess = null;
            m_aigame = false;
            m_finalizedBoard = false;

            // Repaints all 64 squares from a new ChessBoard.
            SetBoard(new ChessBoard());
        }

        public void FiresAI()
        {
            if (chess == null) return;

            // The search runs on its own thread so the UI thread stays free. Calls it makes to
            // SetBoard or SetPiece are marshalled back through Invoke.
            new Thread(new ThreadStart(chess.AISelect)).Start();
        }

        public void SetTurn(Player p)
        {
            if (OnSetTurn != null) OnSetTurn(p);

            if (!ManualBoard)
            {
                currentPlayer = p;
                if (IsCheckmate)
                {
                    // Checkmate freezes both clocks at their final values.
                    timer.Stop();
                }
            }
        }

        public void Stop()
        {
            // Status is set first. Then the game and board are cleared, the clocks zeroed, the
            // turn handed to White and the log emptied.
            SetStatus(false, "Choose New Game or Manual Board.");
            ResetBoard();
            StopTimer();
            SetTurn(Player.WHITE);

            txtLog = new StringBuilder();
        }

        public void Difficulty(int level)
        {
            // RUNNING is read before STOP is raised, so a search cut off by the depth change can
            // be restarted at the new depth.
            bool wasAI = AI.RUNNING; //if AI thinking
            AI.STOP = true;//STOP AI

            AI.DEPTH = level;
            LogMove("AI Difficulty " + level + "\t");

            if(wasAI)
            {
                LogMove("AI Replaying Move\t");
                FiresAI();
            }
        }

        public bool IsCheckmate
        {
            // False when there is no game, so the first digit key always starts one.
            get { return (chess != null) ? chess.detectCheckmate() : false; }
        }

        public void SetBoard(ChessBoard board)
        {
            if (this.InvokeRequired)
            {
                // Invoke blocks until the UI thread has run the same call, so the squares are
                // updated before SetBoard returns.
                this.Invoke(new Action(() => SetBoard(board)));
            }
            else
            {
                for (int i = 0; i < 8; i++)
                {
                    for (int j = 0; j < 8; j++)
                        SetPiece(board.Grid[i][j].piece, board.Grid[i][j].player, j, i);
                }
            }
        }

        public void LogMove(string move)
        {
            if (OnLogMove != null) OnLogMove(move);
            txtLog.Append(move);
            // Keeps only the tail: a 300-character log drops its first 20 characters.
            if (txtLog.Length > 280) txtLog = txtLog.Remove(0, txtLog.Length - 280);
            this.Invalidate();
        }

        public void SetStatus(bool thinking, string message)
        {
            if (OnSetStatus != null) OnSetStatus(thinking, message);
        }

        void DrawBoard(Graphics g)
        {
            if (Board == null) return;
            if (g == null) return;

            try
            {
                for (int i = 0; i < 8; i++)
                {
                    for (int j = 0; j < 8; j++)
                    {
                        using (SolidBrush brush = new SolidBrush(Board[i][j].BackColor))
                        {
                            g.FillRectangle(brush, Board[i][j].Area);
                        }
                        // The highlight is painted inset over the base colour, and the piece image
                        // is then stretched over the full square.
                        if (Board[i][j].ActionColor != Color.Empty)
                        {
                            using (SolidBrush brush = new SolidBrush(Board[i][j].ActionColor))
                            {
                                g.FillRectangle(brush, Board[i][j].ActionArea);
                            }
                        }
                        if (Board[i][j].Image != null) g.DrawImage(Board[i][j].Image, Board[i][j].Area);
                    }
                }
            }
            catch { }
        }

        void DrawMessage(Graphics g)
        {
            if (Board == null) return;
            if (g == null) return;

            try
            {
                using (SolidBrush brush = new SolidBrush(Color.Black))
                {
                    using (StringFormat format = new StringFormat())
                    {
                        format.Alignment = StringAlignment.Center;
                        g.DrawString(message, Font, brush, Bounds, format);
                    }
                }
            }
            catch { }
        }

        void DrawTexts(Graphics g)
        {
            if (Board == null) return;
            if (g == null) return;

            try
            {
                using (SolidBrush brush = new SolidBrush(Color.Black))
                {
                    using (StringFormat format = new StringFormat())
                    {
                        format.Alignment = StringAlignment.Near;
                        // Both labels share one rectangle: White is aligned left and Black is
                        // aligned right.
                        g.DrawString("WHITE" + Environment.NewLine + lblWhiteTime, Font, brush, timersArea, format);
                        format.Alignment = StringAlignment.Far;
                        g.DrawString("BLACK" + Environment.NewLine + lblBlackTime, Font, brush, timersArea, format);
                    }
                }
            }
            catch { }

            try
            {
                using (SolidBrush brush = new SolidBrush(Color.Black))
                {
                    g.DrawString(txtLog.ToString(), Font, brush, movesArea);
                }
            }
            catch { }
        }

        void StopTimer()
        {
            timer.Stop();
            m_whiteTime = new TimeSpan(0);
            m_blackTime = new TimeSpan(0);

            // The "c" format shows a zero TimeSpan as 00:00:00 until the first tick switches to
            // the tenths format.
            lblWhiteTime = String.Format("{0:c}", m_whiteTime);
            lblBlackTime = String.Format("{0:c}", m_blackTime);

            this.Invalidate();
        }

        void ResizeBoard()
        {
            if (Board == null || Board[0] == null || Board[0][0] == null) return;

            // Example: a 606x406 control gives size min(400, 600) = 400, squares of 50 and a
            // vertical offset of 3.
            int size = Math.Min(Height - (2 * PADDING), Width - (2 * PADDING));
            int boxWidth = size / 8;
            int boxHeight = size / 8;
            int X = 0;
            int Y = (Height - size) / 2;

            for (int i = 0; i < 8; i++)
            {
                for (int j = 0; j < 8; j++)
                {
                    Board[i][j].X = (j * boxWidth) + X;
                    // Rows are flipped so that row 0 sits at the bottom: with the numbers above,
                    // row 0 gets Y 353 and row 7 gets Y 3.
                    Board[i][j].Y = size - ((i + 1) * boxHeight) + Y;
                    Board[i][j].Width = boxWidth;
                    Board[i][j].Height = boxHeight;
                }
            }

            // Both text areas start just right of the board. The clocks take about three font
            // lines at the top, and the log fills the rest of the height below.
            timersArea = new RectangleF(size + (2 * PADDING), 2 * PADDING, Width - size - (4 * PADDING), (FontHeight * 3) - 12);
            movesArea = new RectangleF(size + (2 * PADDING), (FontHeight * 3) + (2 * PADDING), Width - size - (4 * PADDING), Height - (FontHeight * 3) - 12);
        }

        PieceBox FindPieceBox(Point pnt)
        {
            PieceBox pbox = null;
            if (Board == null) return pbox;
            bool found = false;
            // Returns the first square containing the point, or null for a point outside the grid
            // such as the text area. found ends the outer loop after the inner break.
            for (int i = 0; i < 8 && !found; i++)
            {
                for (int j = 0; j < 8; j++)
                {
                    if (!Board[i][j].Area.Contains(pnt)) continue;
                    else pbox = Board[i][j];

                    found = true;
                    break;
                }
            }
            return pbox;
        }

        void BoardClick(PieceBox sender)
        {
            if (chess == null) return;

            // Once the game is checkmated, any click returns to the menu instead of selecting.
            if (IsCheckmate)
            {
                restart = true;
                this.Invalidate();
                return;
            }

            for (int i = 0; i < 8; i++)
            {
                for (int j = 0; j < 8; j++)
                {
                    // Highlights left by the previous click are cleared before new ones are drawn.
                    Board[i][j].BackColor = (i + j) % 2 == 0 ? Color.DarkGray : Color.White;
                    Board[i][j].ActionColor = Color.Empty;
                }
            }

            //let's find out which box was actually selected
            for (int i = 0; i < 8; i++)
            {
                // The clicked square is found by reference, which gives its file j within rank i.
                int j = Array.IndexOf<PieceBox>(Board[i], sender);
                if (j > -1)
                {
                    // Selects and highlights moves only in a normal game or a finalized manual
                    // board, and never in an AI-only game. A click while a manual board is still
                    // being set up places the current manual piece.
                    if ((!m_manualBoard || (m_manualBoard && m_finalizedBoard)) && !m_aigame)
                    {
                        //let's see what are the possibilities from this box
                        List<PositionT> moves = chess.Select(new PositionT(j, i));

                        //set up the colors
                        foreach (PositionT move in moves)
                        {
                            // Red marks a target that holds a piece not belonging to the side to
                            // move, or an en passant capture. Every other target is yellow.
                            if (!(chess.Board.Grid[move.number][move.letter].player == chess.Turn ||
                                chess.Board.Grid[move.number][move.letter].piece == Piece.NONE) ||
                                LegalMoveSet.isEnPassant(chess.Board, new MoveT(chess.Selection, move))) //capture
                            {
                                Board[move.number][move.letter].ActionColor = Color.Red;
                            }
                            else
                            {
                                Board[move.number][move.letter].ActionColor = Color.Yellow;
                            }
                        }

                        this.Invalidate();
                    }
                    else if (m_manualBoard && !m_finalizedBoard)
                    {
                        // During setup the piece goes both into the game's board and onto the
                        // display, and then the host is notified.
                        chess.Board.SetPiece(m_manualPiece, m_manualPlayer, j, i);
                        SetPiece(m_manualPiece, m_manualPlayer, j, i);
                        if (OnBoardClick != null) OnBoardClick();
                    }
                    break;
                }
            }
        }

        void SetPiece(Piece piece, Player player, int letter, int number)
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new Action(() => SetPiece(piece, player, letter, number)));
            }
            else
            {
                // Coordinates outside 0 to 7 are ignored. Piece.NONE clears the image; any other
                // piece shows the Canvas image for that player and piece.
                if (letter < 0 || letter > 7 || number < 0 || number > 7) return;
                if (piece == Piece.NONE)
                {
                    Board[number][letter].Image = null;
                    this.Invalidate();
                }
                else
                {
                    Board[number][letter].Image = graphics.Pieces[player][piece];
                    this.Invalidate();
                }
            }
        }

        void timer_Tick(object sender, EventArgs e)
        {
            if (currentPlayer == Player.WHITE)
            {
                // Interval is not set here, so it keeps the WinForms default of 100 ms. The tenths
                // digit is Milliseconds / 100, so 65,300 ms shows as 00:01:05.3.
                m_whiteTime = m_whiteTime.Add(new TimeSpan(0, 0, 0, 0, timer.Interval));
                lblWhiteTime = String.Format("{0:d2}:{1:d2}:{2:d2}.{3:d1}", m_whiteTime.Hours, m_whiteTime.Minutes, m_whiteTime.Seconds, m_whiteTime.Milliseconds / 100);
            }
            else
            {
                m_blackTime = m_blackTime.Add(new TimeSpan(0, 0, 0, 0, timer.Interval));
                lblBlackTime = String.Format("{0:d2}:{1:d2}:{2:d2}.{3:d1}", m_blackTime.Hours, m_blackTime.Minutes, m_blackTime.Seconds, m_blackTime.Milliseconds / 100);
            }

            this.Invalidate();
        }
    }
}

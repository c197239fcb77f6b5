/*
 * Draws and runs a Connect Four game against the computer on a 7-column by 6-row grid, leaving
 * board state, move checks and the computer's move choice to a ConnectFourBoard. A mouse click
 * picks a column, animates the player's coin falling, commits it with Add, then lets the board
 * choose and animate the CPU reply. The animation sets droppingCoin, invalidates and waits while
 * pumping messages, so painting and input run in the middle of a move. A centred message shows the
 * difficulty menu or the game result.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.ConnectFour {
    class ConnectFourPictureBox : PictureBox
    {
        #region Field
        /// <summary>
        /// Cell size in pixels; cx and cy are the grid's top-left offset inside the control.
        /// </summary>
        int cgap = 45;
        int cx = 113;
        int cy = 3;
        /// <summary>
        /// Passed to the board's constructor and to Restart; keys 1 and 2 set it to 3 or 5.
        /// </summary>
        int Level = 3;
        /// <summary>
        /// Non-null only while DropCoin animates; OnMouseDown ignores clicks until it is cleared.
        /// </summary>
        CoinDrop droppingCoin = null;
        ConnectFourBoard b = null;
        string Message = "1. Easy" + Environment.NewLine + "2. Hard";
        #endregion

        #region Ctr
        public ConnectFourPictureBox()
        {
            Message = "1. Easy" + Environment.NewLine + "2. Hard";
            b = new ConnectFourBoard(Level);
            b.OnGameEnd += Board_OnGameEnd;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Column, row and owner of the coin being animated; Value 1 paints yellow, 2 paints red,
        /// anything else white.
        /// </summary>
        class CoinDrop {
            public Point Coin { get; set; }
            public int Value { get; set; }

            public CoinDrop(Point pnt, int v) {
                Coin = pnt;
                Value = v;
            }

            public bool IsEmpty() {
                return Value == 0;
            }

            public bool Check(int q, int w) {
                return q == Coin.X && w == Coin.Y;
            }

            public Color GetColor() {
                if (Value == 0) return Color.White;
                else if (Value == 1) return Color.Yellow;
                else if (Value == 2) return Color.Red;
                else return Color.White;
            }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Raised by the board when a game ends; the outcome stays on screen until the next click
        /// brings back the menu.
        /// </summary>
        private void Board_OnGameEnd(Result result) {
            if (result == Result.PlayerWin)
                Message = "You win!";
            else if(result == Result.CPUWin)
                Message = "You lose...";
            else
                Message = "Drawn";
            this.Invalidate();
        }

        /// <summary>
        /// Nulls b after unsubscribing; the move code re-checks b after each DropCoin because its
        /// message pumping can dispose the control mid-move.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (b != null)
                b.OnGameEnd -= Board_OnGameEnd;
            b = null;
            base.Dispose(disposing);
        }

        /// <summary>
        /// The host forwards key events here; D1 and D2 start a new game at the matching level and
        /// hide the message, and other keys are ignored.
        /// </summary>
        internal void KeyPressedUp(KeyEventArgs e)
        {
            if (b == null) return;

            if (e.KeyCode == Keys.D1)
            {
                Level = 3;
                b.Restart(Level);
                Message = String.Empty;
                this.Invalidate();
            }
            else if (e.KeyCode == Keys.D2)
            {
                Level = 5;
                b.Restart(Level);
                Message = String.Empty;
                this.Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            // The blue backing spans the seven columns plus a 3-pixel margin and the full control
            // height.
            Rectangle r1 = new Rectangle(cx, cy, cgap * 7 + 3, this.Height);
            pe.Graphics.CompositingQuality = CompositingQuality.HighQuality;
            pe.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
            pe.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            using(SolidBrush brush = new SolidBrush(Color.RoyalBlue))
                pe.Graphics.FillRectangle(brush, r1);

            DrawBoard(pe.Graphics, r1);
            DrawMessage(pe.Graphics, r1);
        }
        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (droppingCoin != null) return;
            if (b.EndGame)
            {
                Message = "1. Easy" + Environment.NewLine + "2. Hard";
                this.Invalidate();
            }
            else
            {
                Message = string.Empty;
                // Only clicks strictly inside the grid count; e.g. X = 250 gives (250 - 113) / 45
                // = 3, the fourth column.
                if (e.X > cx && e.X < cx + cgap * 7)
                {
                    if (e.Y > cy && e.Y < cy + cgap * 6)
                    {
                        int value = (e.X - cx) / cgap;
                        if (value >= 0 && value < 7)
                        {
                            // The animation runs before Add, so the falling coin is shown first
                            // and the cell is written only after it lands.
                            DropCoin(value, b.Player);
                            if (b == null) return;
                            int res = b.Add(value, b.Player);
                            // Only a zero result from Add goes on to the turn check and the CPU
                            // reply; any other result skips both.
                            if (res == 0)
                            {
                                this.Invalidate();//clear last
                                b.TurnCheck();
                                // The turn goes to the CPU before its move and comes back to the
                                // player only if the CPU's Add also returns 0.
                                b.Turn = b.CPU;
                                if (b.EndGame == false)
                                {
                                    b.Column = b.Think();
                                    DropCoin(b.Column, b.CPU);
                                    if (b == null) return;
                                    int res2 = b.Add(b.Column, b.CPU);
                                    if (res2 == 0)
                                    {
                                        b.Line = 6 - (b.Tops[b.Column]);
                                        b.Turn = b.Player;
                                    }
                                }
                                this.Invalidate();//clear last
                                b.TurnCheck();
                            }
                        }

                    }

                }
            }


        }

        private void DrawMessage(Graphics g, Rectangle area) {
            if (String.IsNullOrEmpty(Message)) return;
            using (StringFormat format = new StringFormat())
            {
                format.Alignment = StringAlignment.Center;
                format.LineAlignment = StringAlignment.Center;
                using (SolidBrush brush = new SolidBrush(Color.Black))
                using (Font f1 = new Font(Font.Name, 35f)) {
                    
                    g.DrawString(Message, f1, brush, area, format);
                }
            }
        }
        /// <summary>
        /// Rows are indexed bottom-up: the top screen row is y = 5 and each row below it lowers y
        /// by one, while x runs left to right from 0.
        /// </summary>
        private void DrawBoard(Graphics g, Rectangle area)
        {
            if (g == null) return;
            int x = 0;
            int y = 5;
            for (int idx_y = cy; idx_y < cy + cgap * 6; idx_y += cgap)
            {
                for (int idx_x = cx; idx_x < cx + cgap * 7; idx_x += cgap)
                {
                    // Each hole is inset 3 pixels and drawn 3 pixels smaller than cgap, which
                    // leaves a blue gap between holes; the animated coin is painted over its
                    // cell's stored colour.
                    if (b.Board[x, y] == 0)
                    using (SolidBrush brush = new SolidBrush(Color.White))
                        g.FillEllipse(brush, idx_x + 3, idx_y + 3, cgap - 3, cgap - 3);
                    if (b.Board[x, y] == 1)
                    using (SolidBrush brush = new SolidBrush(Color.Yellow))
                        g.FillEllipse(brush, idx_x + 3, idx_y + 3, cgap - 3, cgap - 3);
                    if (b.Board[x, y] == 2)
                    using (SolidBrush brush = new SolidBrush(Color.Red))
                        g.FillEllipse(brush, idx_x + 3, idx_y + 3, cgap - 3, cgap - 3);
                    if (droppingCoin != null && !droppingCoin.IsEmpty())
                    {
                        if (droppingCoin.Check(x, y))
                            using (SolidBrush brush = new SolidBrush(droppingCoin.GetColor()))
                                g.FillEllipse(brush, idx_x + 3, idx_y + 3, cgap - 3, cgap - 3);
                    }
                    // The outline is drawn last, so every hole keeps a black border whether it is
                    // filled or not.
                    using (Pen pen = new Pen(Color.Black))
                        g.DrawEllipse(pen, idx_x + 3, idx_y + 3, cgap - 3, cgap - 3);
                    x++;
                }
                x = 0;
                y--;
            }
        }
        /// <summary>
        /// Animates coin falling down column c: it starts at row 5 and moves down one row every 200
        /// ms, stopping above the first occupied cell or at row 0, then clears droppingCoin. It
        /// never writes to the board.
        /// </summary>
        private void DropCoin(int c, int coin)
        {
            if (b == null) return;
            int go = 5;

            while (true)
            {
                droppingCoin = new CoinDrop(new Point(c,go),coin);
                go--;
                if (go < 0) break;
                if (b == null || b.Board[c, go] != 0)
                    break;
                this.Invalidate();
                ShortWaitMsec(200);   //delay 
            }
            droppingCoin = null;


        }

        private void ShortWaitMsec(double dMsec)
        {
            // ToOADate counts in days, so the wait becomes a fraction of a day: 200 ms is 200 /
            // 86,400,000, about 0.0000023 days.
            double d24Hr = 60 * 60 * 24 * 1000;
            double dStart = DateTime.UtcNow.ToOADate();
            while ((DateTime.UtcNow.ToOADate() - dStart) < dMsec / d24Hr) {
                System.Threading.Thread.Sleep(1);
                // Pumping messages lets the queued Invalidate repaint and lets clicks, key presses
                // and disposal run during the wait.
                Application.DoEvents();
                if ((DateTime.UtcNow.ToOADate() - dStart) < 0) return; //in case the system clock is set back to a past time.
            }
        }
        #endregion
    }
}

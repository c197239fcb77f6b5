/*
 * Runs a Pong game drawn entirely inside a PictureBox: a player paddle on the left, a computer
 * paddle on the right, a ball, a dashed center line and two-digit scores. A 17 ms WinForms timer
 * drives each frame. On each frame the ball moves, its speed may rise, and edge checks bounce it
 * or award a point. Paddle hits then reverse the ball, both paddles move, and Invalidate makes
 * OnPaint draw everything from the rectangle fields and point arrays. Input arrives through
 * PlayerKeyDown and PlayerKeyUp: Up or Down starts the timer and Space pauses it. After every
 * point the ball is recentred, speeds are reset and the timer stops until play resumes.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Pong
{
    internal class PongPongPictureBox : PictureBox
    {
        /// <summary>
        /// Paddle direction set by the keys: Top moves up, Bottom moves down, None holds still.
        /// </summary>
        AnchorStyles direction = AnchorStyles.None;
        /// <summary>
        /// Game objects are plain Rectangle structs painted in OnPaint, not child controls, so
        /// moving one means assigning its Location back into the field.
        /// </summary>
        Rectangle picBoxPlayer;
        Rectangle picBoxAI;
        Rectangle picBoxBall;
        Size sizePlayer = new Size(10, 60);
        Size sizeAI = new Size(10, 60);
        Size sizeBall = new Size(10, 10);

        /// <summary>
        /// Digit outlines as polylines in a unit square, with x and y in 0..1 and y growing
        /// downward; GetScore scales them into a score box.
        /// </summary>
        PointF[] zero;
        PointF[] one;
        PointF[] two;
        PointF[] three;
        PointF[] four;
        PointF[] five;
        PointF[] six;
        PointF[] seven;
        PointF[] eight;
        PointF[] nine;
        /// <summary>
        /// Scaled polylines for the tens digit (L1) and the ones digit (L2) of each score, rebuilt
        /// by CalculateScores.
        /// </summary>
        PointF[] plScoreL1;
        PointF[] plScoreL2;
        PointF[] aiScoreL1;
        PointF[] aiScoreL2;

        /// <summary>
        /// Screen boxes for the score digits: the names ending in 1 hold the ones digit, those
        /// ending in 10 the tens digit.
        /// </summary>
        Rectangle picScorePlayer1;
        Rectangle picScoreAI1;
        Rectangle picScorePlayer10;
        Rectangle picScoreAI10;

        /// <summary>
        /// Center-line endpoints, which OnPaint reads in pairs.
        /// </summary>
        Point[] separators;

        Timer gameTime;

        /// <summary>
        /// Ball Y at the previous AI update; -1 means it has not been recorded yet.
        /// </summary>
        int lastBallY = -1;
        /// <summary>
        /// Per-tick ball step in pixels, whose sign gives the direction; playerWalk and aiWalk are
        /// the paddle steps per tick.
        /// </summary>
        int ballSpeedX = 5;
        int ballSpeedY = 5;
        int playerWalk = 8;
        int aiWalk = 10;

        /// <summary>
        /// Seconds between speed-ups.
        /// </summary>
        int secIncrease = 10;
        /// <summary>
        /// OLE Automation date, in days, of the last speed-up; 0 forces a speed-up on the next
        /// tick.
        /// </summary>
        double dtIncrease = 0;

        int playerScore = 0;
        int aiScore = 0;

        public PongPongPictureBox() : base()
        {
            //REmove flickering
            DoubleBuffered = true;

            //Create rectangles for the 2 players, and separator
            picBoxPlayer = new Rectangle();
            picBoxAI = new Rectangle();
            picBoxBall = new Rectangle();

            //Create line points for the line
            separators = new Point[0];

            #region Points for the digit in screen
            // zero returns to its first point to close the square; one is a single vertical stroke
            // along the right side.
            zero = new PointF[] {
                new PointF(0,0),
                new PointF(1,0),
                new PointF(1,1),
                new PointF(0,1),
                new PointF(0,0)
            };

            one = new PointF[] {
                new PointF(1,0),
                new PointF(1,1)
            };

            two = new PointF[] {
                new PointF(0,0),
                new PointF(1,0),
                new PointF(1,0.5f),
                new PointF(0,0.5f),
                new PointF(0,1),
                new PointF(1,1)
            };

            three = new PointF[] {
                new PointF(0,0),
                new PointF(1,0),
                new PointF(1,0.5f),
                new PointF(0,0.5f),
                new PointF(1,0.5f),
                new PointF(1,1),
                new PointF(0,1)
            };

            four = new PointF[] {
                new PointF(0,0),
                new PointF(0,0.5f),
                new PointF(1,0.5f),
                new PointF(1,0),
                new PointF(1,1)
            };

            five = new PointF[] {
                new PointF(1,0),
                new PointF(0,0),
                new PointF(0,0.5f),
                new PointF(1,0.5f),
                new PointF(1,1),
                new PointF(0,1)
            };
            six = new PointF[] {
                new PointF(1,0),
                new PointF(0,0),
                new PointF(0,1),
                new PointF(1,1),
                new PointF(1,0.5f),
                new PointF(0,0.5f)
            };

            seven = new PointF[] {
                new PointF(0,0),
                new PointF(1,0),
                new PointF(1,1)
            };

            eight = new PointF[] {
                new PointF(0,0),
                new PointF(1,0),
                new PointF(1,1),
                new PointF(0,1),
                new PointF(0,0),
                new PointF(0,0.5f),
                new PointF(1,0.5f)
            };

            nine = new PointF[] {
                new PointF(0,1),
                new PointF(1,1),
                new PointF(1,0),
                new PointF(0,0),
                new PointF(0,0.5f),
                new PointF(1,0.5f)
            };

            #endregion

            //Resize the controls
            ResizeControls();

            //Create the gameTime timer
            gameTime = new Timer();
            // 17 ms gives roughly 60 ticks per second; the timer stays off until Up or Down is
            // pressed.
            gameTime.Enabled = false;
            gameTime.Interval = 17;
            gameTime.Tick += GameTime_Tick;

            playerScore = 0;
            aiScore = 0;
            CalculateScores();

            // Centres the ball and sets the starting speeds. The timer already exists, so
            // ResetTimer can disable it.
            ResetBall();
        }
        #region Game Player Interface
        /// <summary>
        /// Start the game with the player input
        /// </summary>
        /// <param name="e"></param>
        public void PlayerKeyDown(Keys e)
        {
            // After Dispose the timer is null, so keys are ignored.
            if (gameTime == null) return;

            // Only Up and Down start play; any other key leaves the direction unchanged.
            if (e == Keys.Down)
            {
                if (!gameTime.Enabled) gameTime.Enabled = true;
                direction = AnchorStyles.Bottom;
            }
            else if (e == Keys.Up)
            {
                if (!gameTime.Enabled) gameTime.Enabled = true;
                direction = AnchorStyles.Top;
            }
        }
        /// <summary>
        /// End the game for the player
        /// </summary>
        /// <param name="e"></param>
        public void PlayerKeyUp(Keys e)
        {
            if (gameTime == null) return;

            // Space toggles pause. Releasing any key, Space included, stops the paddle until
            // another KeyDown arrives.
            if (e == Keys.Space)
                gameTime.Enabled = !gameTime.Enabled;
            direction = AnchorStyles.None;
        }
        #endregion

        #region Overridden methods from the PictureBox

        /// <summary>
        /// Method for draw the game
        /// </summary>
        /// <param name="pe"></param>
        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

            // The state is restored in finally, so antialiasing does not carry over to later
            // painting on the same Graphics.
            GraphicsState state = null;
            try
            {
                //Save state for vertual graphics
                state = pe.Graphics.Save();

                //Smoothing is better
                pe.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

                //Background is black
                pe.Graphics.Clear(Color.Black);

                #region Scores
                // Each polyline is drawn as segments between consecutive points; an empty array
                // gives Length - 1 = -1, so nothing is drawn.
                using (Pen penl1l2 = new Pen(Color.Gray, 3f))
                {
                    //Player1 score
                    for (int i = 0; i < plScoreL1.Length - 1; i++)
                        pe.Graphics.DrawLine(penl1l2, plScoreL1[i], plScoreL1[i + 1]);
                    for (int i = 0; i < plScoreL2.Length - 1; i++)
                        pe.Graphics.DrawLine(penl1l2, plScoreL2[i], plScoreL2[i + 1]);

                    //AI score
                    for (int i = 0; i < aiScoreL1.Length - 1; i++)
                        pe.Graphics.DrawLine(penl1l2, aiScoreL1[i], aiScoreL1[i + 1]);
                    for (int i = 0; i < aiScoreL2.Length - 1; i++)
                        pe.Graphics.DrawLine(penl1l2, aiScoreL2[i], aiScoreL2[i + 1]);
                }
                #endregion
                #region Draw line separator
                using (Pen lineSeparator = new Pen(Color.White, 5 /*5px line separator*/))
                {
                    // Points are taken in pairs (0–1, 2–3, …); with an odd count, the i < Length -
                    // 1 bound skips the last point.
                    for (int i = 0; i < separators.Length - 1; i += 2)
                        pe.Graphics.DrawLine(lineSeparator, separators[i], separators[i + 1]);
                }
                #endregion
                #region Draw players and ball
                // Paddles and ball are white rectangles filled straight from their fields.
                using (SolidBrush brush = new SolidBrush(Color.White))
                {
                    pe.Graphics.FillRectangle(brush, picBoxPlayer);
                    pe.Graphics.FillRectangle(brush, picBoxAI);
                    pe.Graphics.FillRectangle(brush, picBoxBall);
                }
                #endregion

            }
            catch
            {
                //Maybe not the size was ready
            }
            finally
            {
                //Restore graphics
                if (state != null)
                    pe.Graphics.Restore(state);
            }
            state = null;
        }

        /// <summary>
        /// Override for resize the game position and size the controls
        /// </summary>
        /// <param name="e"></param>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // Repositions the paddles, ball, center line and score digits for the new size; the
            // scores and the timer state are kept.
            ResizeControls();
        }

        /// <summary>
        /// Stop the game timer and dispose resources
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // The null check makes a second Dispose do nothing more. Unhooking Tick and disabling
            // the timer stop further frames.
            base.Dispose(disposing);
            if (gameTime == null) return;
            gameTime.Enabled = false;
            gameTime.Tick -= GameTime_Tick;
            gameTime.Dispose();
            gameTime = null;
        }
        #endregion
        /// <summary>
        /// Calculate the points for draw any score digit
        /// </summary>
        /// <param name="area"></param>
        /// <param name="score"></param>
        /// <returns></returns>
        PointF[] GetScore(Rectangle area, string score)
        {
            // Maps each unit point p to (area.X + p.X * Width, area.Y + p.Y * Height). For
            // example, area (100,10,25,50) with point (1,0.5) gives (125,35). Any string other
            // than a single "0" to "9" yields an empty array.
            PointF[] toDraw = null;
            if (score == "0")
            {
                toDraw = new PointF[zero.Length];
                for (int i = 0; i < zero.Length; i++)
                    toDraw[i] = new PointF(area.X + zero[i].X * area.Width, area.Y + zero[i].Y * area.Height);
            }
            else if (score == "1")
            {
                toDraw = new PointF[one.Length];
                for (int i = 0; i < one.Length; i++)
                    toDraw[i] = new PointF(area.X + one[i].X * area.Width, area.Y + one[i].Y * area.Height);
            }
            else if (score == "2")
            {
                toDraw = new PointF[two.Length];
                for (int i = 0; i < two.Length; i++)
                    toDraw[i] = new PointF(area.X + two[i].X * area.Width, area.Y + two[i].Y * area.Height);
            }
            else if (score == "3")
            {
                toDraw = new PointF[three.Length];
                for (int i = 0; i < three.Length; i++)
                    toDraw[i] = new PointF(area.X + three[i].X * area.Width, area.Y + three[i].Y * area.Height);
            }
            else if (score == "4")
            {
                toDraw = new PointF[four.Length];
                for (int i = 0; i < four.Length; i++)
                    toDraw[i] = new PointF(area.X + four[i].X * area.Width, area.Y + four[i].Y * area.Height);
            }
            else if (score == "5")
            {
                toDraw = new PointF[five.Length];
                for (int i = 0; i < five.Length; i++)
                    toDraw[i] = new PointF(area.X + five[i].X * area.Width, area.Y + five[i].Y * area.Height);
            }
            else if (score == "6")
            {
                toDraw = new PointF[six.Length];
                for (int i = 0; i < six.Length; i++)
                    toDraw[i] = new PointF(area.X + six[i].X * area.Width, area.Y + six[i].Y * area.Height);
            }
            else if (score == "7")
            {
                toDraw = new PointF[seven.Length];
                for (int i = 0; i < seven.Length; i++)
                    toDraw[i] = new PointF(area.X + seven[i].X * area.Width, area.Y + seven[i].Y * area.Height);
            }
            else if (score == "8")
            {
                toDraw = new PointF[eight.Length];
                for (int i = 0; i < eight.Length; i++)
                    toDraw[i] = new PointF(area.X + eight[i].X * area.Width, area.Y + eight[i].Y * area.Height);
            }
            else if (score == "9")
            {
                toDraw = new PointF[nine.Length];
                for (int i = 0; i < nine.Length; i++)
                    toDraw[i] = new PointF(area.X + nine[i].X * area.Width, area.Y + nine[i].Y * area.Height);
            }
            else
                toDraw = new PointF[0];
            return toDraw;
        }
        /// <summary>
        /// Calculate the score points for draw the digit
        /// </summary>
        void CalculateScores()
        {
            // ToString("00") pads to two digits, so a score of 7 gives "07": tens "0", ones "7".
            // Scores stay in 0..99 because GameAreaCollisions wraps them.
            plScoreL1 = GetScore(picScorePlayer10, playerScore.ToString("00").Substring(0, 1));
            plScoreL2 = GetScore(picScorePlayer1, playerScore.ToString("00").Substring(1, 1));
            aiScoreL1 = GetScore(picScoreAI10, aiScore.ToString("00").Substring(0, 1));
            aiScoreL2 = GetScore(picScoreAI1, aiScore.ToString("00").Substring(1, 1));
        }
        /// <summary>
        /// Game tick timer with 60 ticks for second as a max
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void GameTime_Tick(object sender, EventArgs e)
        {
            //Move ball
            picBoxBall.Location = new Point(picBoxBall.Location.X + ballSpeedX, picBoxBall.Location.Y + ballSpeedY);

            IncreaseSpeed();

            // Edge checks run before paddle checks. A ball that left the area has already been
            // recentred, and the timer disabled, by the time paddles are tested.
            GameAreaCollisions();

            PadlleCollision();

            // Paddles move after the collision test, so a hit is judged against their positions
            // from the previous tick.
            PlayerMovement();

            AIMovement();

            //Repaint image pictures
            this.Invalidate();
        }
        /// <summary>
        /// Increase speed of the ball
        /// </summary>
        void IncreaseSpeed()
        {
            // ToOADate counts days, so 10 / 86400 is 10 seconds expressed in days. The check
            // passes at most once per 10 s, and at once when dtIncrease is 0.
            if (DateTime.UtcNow.ToOADate() - dtIncrease < (double)secIncrease / 86400.0)
                return;

            dtIncrease = DateTime.UtcNow.ToOADate();
            // Each step adds 1 away from zero: 5 becomes 6 and -5 becomes -6, so the direction is
            // kept while the speed grows.
            int sign = +1;
            if (ballSpeedX < 0) sign = -1;
            ballSpeedX += sign;

            sign = +1;
            if (ballSpeedY < 0) sign = -1;
            ballSpeedY += sign;

            // The AI step grows with the ball, while playerWalk stays at 8.
            aiWalk++;
        }
        /// <summary>
        /// Resize the controls for implement resizable canvas
        /// </summary>
        void ResizeControls()
        {
            //Separator every 10 points, half-size 5, 5-colored 5-none
            int totalPoints = ClientSize.Height / 5;
            // Worked case: a height of 300 gives totalPoints 60 and total 30. Because pastY grows
            // by 10 while i * 5 grows by 5, point i sits at y = 15 * i (0, 15, 30, …). OnPaint
            // joins 0–15, 30–45 and so on into 15 px dashes with 15 px gaps.
            int total = totalPoints / 2;
            int centerX = ClientSize.Width / 2;
            int pastY = 0;
            separators = new Point[total];
            for (int i = 0; i < total; i++)
            {
                separators[i] = new Point(centerX, pastY + i * 5);
                pastY += 10;
            }

            // Digits are 25x50 boxes 10 px from the top. The player's tens box is at center-65 and
            // ones at center-35; the AI's tens box is at center+10 and ones at center+40.
            picScorePlayer1 = new Rectangle(ClientSize.Width / 2 - 35, 10, 25, 50);
            picScorePlayer10 = new Rectangle(ClientSize.Width / 2 - 65, 10, 25, 50);

            picScoreAI1 = new Rectangle(ClientSize.Width / 2 + 40, 10, 25, 50);
            picScoreAI10 = new Rectangle(ClientSize.Width / 2 + 10, 10, 25, 50);

            //Resize player/AI controls
            picBoxPlayer.Size = sizePlayer;
            // The left paddle's x is half its width (5 px). It is centred vertically, so a height
            // of 300 gives y = 150 - 30 = 120.
            picBoxPlayer.Location = new Point(picBoxPlayer.Width / 2, ClientSize.Height / 2 - picBoxPlayer.Height / 2);

            picBoxAI.Size = sizeAI;
            // The right paddle sits 1.5 widths (15 px) from the right edge and is centred
            // vertically like the left one; both are 60 tall.
            picBoxAI.Location = new Point(ClientSize.Width - (picBoxAI.Width + picBoxAI.Width / 2), ClientSize.Height / 2 - picBoxPlayer.Height / 2);

            picBoxBall.Size = sizeBall;
            picBoxBall.Location = new Point(ClientSize.Width / 2 - picBoxBall.Width / 2, ClientSize.Height / 2 - picBoxBall.Height / 2);

            // Score points depend on the digit boxes set above, so they are rebuilt after them.
            CalculateScores();
        }

        /// <summary>
        /// Check collisions with the game area
        /// </summary>
        void GameAreaCollisions()
        {
            // The bounce test comes first, so on a tick where the ball is past the top or bottom,
            // the scoring checks are skipped.
            if (picBoxBall.Location.Y > ClientSize.Height - picBoxBall.Height || picBoxBall.Location.Y < 0)
            {
                ballSpeedY = -ballSpeedY;
            }
            else if (picBoxBall.Location.X > ClientSize.Width)
            {
                // The ball's left side beyond the right edge scores for the player. Scores wrap
                // from 99 back to 0 to keep two digits.
                playerScore++;
                if (playerScore > 99) playerScore = 0;
                CalculateScores();
                // ResetBall also stops the timer, so play pauses after every point.
                ResetBall();
            }
            else if (picBoxBall.Location.X < 0)
            {
                // The ball's left side passing x = 0 scores for the AI.
                aiScore++;
                if (aiScore > 99) aiScore = 0;
                CalculateScores();
                ResetBall();
            }
        }
        #region Reset ball
        /// <summary>
        /// Reset the ball on one hole
        /// </summary>
        void ResetBall()
        {
            // Only the ball is recentred; the paddles stay where they are.
            picBoxBall.Location = new Point(ClientSize.Width / 2 - picBoxBall.Width / 2, ClientSize.Height / 2 - picBoxBall.Height / 2);

            ResetTimer();
        }
        /// <summary>
        /// Reset the winer timer
        /// </summary>
        void ResetTimer()
        {
            // gameTime is null after Dispose, hence the check.
            if (gameTime != null)
                gameTime.Enabled = false;

            // Both starting speeds are positive, so after every reset the ball heads right and
            // down.
            ballSpeedX = 5;
            ballSpeedY = 5;
            playerWalk = 8;
            aiWalk = 10;
            // dtIncrease 0 makes the first tick of each rally raise the ball speeds to 6 and
            // aiWalk to 11 at once.
            dtIncrease = 0;
        }
        #endregion
        #region Automatic movements
        /// <summary>
        /// Move the player by user input
        /// </summary>
        void PlayerMovement()
        {
            // x is pinned at half the paddle width, as in ResizeControls.
            int playerX = picBoxPlayer.Width / 2;
            if (direction == AnchorStyles.None) return;

            if (direction == AnchorStyles.Top)
            {
                int playerY = picBoxPlayer.Location.Y - playerWalk;
                // y is clamped to 0..ClientSize.Height - 60; for example, a height of 300 allows
                // at most 240.
                if (playerY < 0) playerY = 0;
                picBoxPlayer.Location = new Point(playerX, playerY);
            }
            else if (direction == AnchorStyles.Bottom)
            {
                int playerY = picBoxPlayer.Location.Y + playerWalk;
                if (playerY > ClientSize.Height - picBoxPlayer.Size.Height) playerY = ClientSize.Height - picBoxPlayer.Size.Height;
                picBoxPlayer.Location = new Point(playerX, playerY);
            }
        }
        /// <summary>
        /// Automatic move for the AI paddle
        /// </summary>
        void AIMovement()
        {
            // The AI moves, and lastBallY is updated, only while the ball travels toward it
            // (ballSpeedX > 0). The first rightward tick after a bounce therefore compares against
            // the Y from the last rightward tick.
            if (ballSpeedX > 0)
            {
                if (lastBallY < 0)
                    lastBallY = picBoxBall.Y;

                int AIX = ClientSize.Width - (picBoxAI.Width + picBoxAI.Width / 2);

                int AIY = 0;
                // If the ball is above the paddle's top, the paddle takes a full step up. If it is
                // below the paddle bottom plus one ball height, a full step down. Otherwise it
                // takes a half step following the ball's vertical motion, using integer division,
                // so aiWalk 11 gives 5.
                if (picBoxBall.Location.Y < picBoxAI.Location.Y)
                    AIY = picBoxAI.Location.Y - aiWalk;
                else if (picBoxBall.Location.Y > picBoxAI.Location.Y + picBoxAI.Height + picBoxBall.Height)
                    AIY = picBoxAI.Location.Y + aiWalk;
                else
                {
                    if (picBoxBall.Y < lastBallY) AIY = picBoxAI.Location.Y - aiWalk / 2;
                    else if (picBoxBall.Y > lastBallY) AIY = picBoxAI.Location.Y + aiWalk / 2;
                    else AIY = picBoxAI.Location.Y;
                }
                lastBallY = picBoxBall.Y;

                // Clamped to the client area like the player paddle.
                if (AIY < 0) AIY = 0;
                else if (AIY > ClientSize.Height - picBoxAI.Size.Height) AIY = ClientSize.Height - picBoxAI.Size.Height;

                picBoxAI.Location = new Point(AIX, AIY);
            }
        }
        #endregion
        /// <summary>
        /// Test collision with the ball
        /// </summary>
        void PadlleCollision()
        {
            // Each paddle is tested separately against the ball's position after this tick's move;
            // only the X speed changes sign and the Y speed is kept.
            if (picBoxBall.IntersectsWith(picBoxAI))
            {
                ballSpeedX = -ballSpeedX;
            }
            if (picBoxBall.IntersectsWith(picBoxPlayer))
            {
                ballSpeedX = -ballSpeedX;
            }
        }
    }
}

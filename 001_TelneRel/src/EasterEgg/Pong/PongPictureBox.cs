/*
 * A Pong game drawn inside a picture box, using three rectangles for the player paddle, the
 * computer paddle and the ball. ResizeControls lays them out and OnPaint fills them. A click
 * starts the timer, and each tick moves the ball, raises its speed, bounces it off walls and
 * paddles, moves both paddles and repaints. When the ball leaves the left or right side, it is
 * recentred, its speed is reset and the timer stops until the next click.
 */
#region Using Directives

using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

#endregion

namespace TelneRel.EasterEgg.Pong {
  internal class PongPictureBox : PictureBox {

    #region Member Variables
    Rectangle picBoxPlayer;
    Rectangle picBoxAI;
    Rectangle picBoxBall;

    Size sizePlayer = new Size(20, 80);
    Size sizeAI = new Size(20, 80);
    Size sizeBall = new Size(20, 20);

    Timer gameTime;
    int ballSpeedX = 2;
    int ballSpeedY = 2;
    int secIncrease = 10;
    /// <summary>
    /// Time of the last speed-up as an OLE Automation date, counted in days. Zero makes the first
    /// tick after a reset speed up at once.
    /// </summary>
    double dtIncrease = 0;

    #endregion

    #region Constructors

    public PongPictureBox() {
      this.DoubleBuffered = true;
      picBoxPlayer = new Rectangle();
      picBoxAI = new Rectangle();
      picBoxBall = new Rectangle();

      ResizeControls();

      gameTime = new Timer();
      gameTime.Enabled = false;
      // 17 ms gives roughly 60 ticks per second.
      gameTime.Interval = 17;
      gameTime.Tick += new EventHandler(GameTime_Tick);

      // Runs after the timer exists, so ResetTimer can disable it and set the starting speeds.
      ResetBall();
    }

    #endregion

    #region Overriden Methods

    protected override void OnPaint(PaintEventArgs pe) {
      base.OnPaint(pe);
      // The state is restored at the end so the anti-alias setting does not carry over to later
      // drawing on this Graphics.
      System.Drawing.Drawing2D.GraphicsState gsPadles = pe.Graphics.Save();
      pe.Graphics.SmoothingMode = SmoothingMode.AntiAlias;

      using (SolidBrush caneta = new SolidBrush(Color.Blue)) {
        pe.Graphics.FillRectangle(caneta, picBoxPlayer);
      }

      using (SolidBrush caneta = new SolidBrush(Color.Red)) {
        pe.Graphics.FillRectangle(caneta, picBoxAI);
      }

      using (SolidBrush caneta = new SolidBrush(Color.Green)) {
        pe.Graphics.FillEllipse(caneta, picBoxBall);
      }

      pe.Graphics.Restore(gsPadles);
    }

    protected override void OnResize(EventArgs e) {
      base.OnResize(e);
      ResizeControls();
    }

    protected override void OnClick(EventArgs e) {
      base.OnClick(e);
      gameTime.Enabled = true;
    }

    protected override void Dispose(bool disposing) {
      base.Dispose(disposing);

      if (gameTime != null) {
        gameTime.Enabled = false;
        gameTime.Tick -= new EventHandler(GameTime_Tick);
        gameTime.Dispose();
        gameTime = null;
      }
    }

    #endregion

    #region Private Methods

    private void GameTime_Tick(object sender, EventArgs e) {
      picBoxBall.Location = new Point((picBoxBall.Location.X + ballSpeedX), (picBoxBall.Location.Y + ballSpeedY));
      IncreaseSpeed();
      GameAreaCollisions();
      PadlleCollision();
      PlayerMovement();
      AIMovement();
      this.Invalidate();
    }

    private void IncreaseSpeed() {
      // OA dates count days, so ten seconds is 10/86400 of a day. Until that much time has passed
      // since the last speed-up, nothing changes.
      if (DateTime.UtcNow.ToOADate() - dtIncrease < (double)secIncrease / 86400) { return; }
      dtIncrease = DateTime.UtcNow.ToOADate();

      // Adds one away from zero so the direction is kept: -3 becomes -4 and 2 becomes 3.
      int speed = 1; if (ballSpeedX < 0) { speed = -1; }
      ballSpeedX += speed;
      speed = 1; if (ballSpeedY < 0) { speed = -1; }
      ballSpeedY += speed;
    }

    private void ResizeControls() {
      picBoxPlayer.Size = sizePlayer;
      // The paddle is inset by half its width (10 px) from the left edge and centred vertically.
      picBoxPlayer.Location = new Point((picBoxPlayer.Width / 2), ((ClientSize.Height / 2) - (picBoxPlayer.Height / 2)));

      picBoxAI.Size = sizeAI;
      picBoxAI.Location = new Point((ClientSize.Width - ((picBoxAI.Width) + (picBoxAI.Width / 2))), ((ClientSize.Height / 2) - (picBoxPlayer.Height / 2)));

      picBoxBall.Size = sizeBall;
      picBoxBall.Location = new Point(((ClientSize.Width / 2) - (picBoxBall.Width / 2)), ((ClientSize.Height / 2) - (picBoxBall.Height / 2)));
    }

    private void GameAreaCollisions() {
      // Because of the else-if chain, a tick that bounces vertically does not check the side
      // edges.
      if (picBoxBall.Location.Y > ClientSize.Height - picBoxBall.Height || picBoxBall.Location.Y < 0) {
        ballSpeedY = -ballSpeedY;
      } else if (picBoxBall.Location.X > ClientSize.Width) {
        ResetBall();
      } else if (picBoxBall.Location.X < 0) {
        ResetBall();
      }
    }

    private void ResetBall() {
      picBoxBall.Location = new Point(((ClientSize.Width / 2) - (picBoxBall.Width / 2)), ((ClientSize.Height / 2) - (picBoxBall.Height / 2)));
      ResetTimer();
    }

    private void ResetTimer() {
      if (gameTime != null) {
        gameTime.Enabled = false;
      }
      ballSpeedX = 2; ballSpeedY = 2;
      dtIncrease = 0;
    }

    private void PlayerMovement() {
      // The paddle moves only when the cursor, converted to client coordinates, keeps it fully
      // inside. Otherwise it stays where it was.
      if (PointToClient(Cursor.Position).Y >= picBoxPlayer.Height / 2 &&
        PointToClient(Cursor.Position).Y <= ClientSize.Height - picBoxPlayer.Height / 2) {

        int x = picBoxPlayer.Width / 2;
        int y = PointToClient(Cursor.Position).Y - (picBoxPlayer.Height / 2);
        picBoxPlayer.Location = new Point(x, y);
      }
    }

    private void AIMovement() {
      if (ballSpeedX > 0) {
        // Follows the ball only while it moves right, and puts the paddle's middle at the ball's
        // top coordinate.
        picBoxAI.Location = new Point((ClientSize.Width - ((picBoxAI.Width) + (picBoxAI.Width / 2))), (picBoxBall.Location.Y - (picBoxAI.Height / 2)));
      }
    }

    private void PadlleCollision() {
      if (picBoxBall.IntersectsWith(picBoxAI)) {
        ballSpeedX = -ballSpeedX;
      }

      if (picBoxBall.IntersectsWith(picBoxPlayer)) {
        ballSpeedX = -ballSpeedX;
      }
    }

    #endregion
  }
}

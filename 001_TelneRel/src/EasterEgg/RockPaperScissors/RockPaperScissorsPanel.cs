/*
 * Draws and runs a rock-paper-scissors game inside a PictureBox. Three 30-pixel buttons sit at the
 * top left, the player's last hand at the bottom left, the computer's mirrored hand at the bottom
 * right, and win, draw and loss counts from an RPSGame fill a centred score area. A left click on
 * a button plays that hand and stamps the time; a right click restarts the game. StartResetTimer
 * posts CheckTimer to the UI thread, which pumps messages until about three seconds have passed
 * and then hides the hands. The semaphore flag keeps one such loop at a time, and clicks during
 * the wait only move the timestamp forward.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;

namespace TelneRel.EasterEgg.RockPaperScissors
{
    internal class RockPaperScissorsPanel : PictureBox
    {
        #region Private Members

        /// <summary>
        /// Game state; drawing and click handling return early while this is null.
        /// </summary>
        private RPSGame rps = null;
        private Image rockImage = null;
        private Image paperImage = null;
        private Image scissorsImage = null;
        /// <summary>
        /// The cpu images are horizontal mirrors of the player images, built once in the
        /// constructor.
        /// </summary>
        private Image cpuRockImage = null;
        private Image cpuPaperImage = null;
        private Image cpuScissorsImage = null;

        /// <summary>
        /// Hit areas start at x 10, 45 and 80 with width 30, leaving 5-pixel gaps; OnResize resets
        /// them to the same values.
        /// </summary>
        private Rectangle rockArea = new Rectangle(10, 10, 30, 30);
        private Rectangle paperArea = new Rectangle(45, 10, 30, 30);
        private Rectangle scissorsArea = new Rectangle(80, 10, 30, 30);
        /// <summary>
        /// Stays empty until the first OnResize gives it a size.
        /// </summary>
        private Rectangle scoreArea = Rectangle.Empty;
        private bool rockHover = false;
        private bool paperHover = false;
        private bool scissorsHover = false;

        private string currentHumanHand = string.Empty;
        /// <summary>
        /// UTC time of the last play as an OLE Automation date in days; 0 means no hands are shown.
        /// </summary>
        private double currentHandTimestamp = 0;

        /// <summary>
        /// True while a CheckTimer loop is running.
        /// </summary>
        private bool semaphore = false;

        #endregion

        #region Public Properties

        /// <summary>
        /// An auto-property override, so the font set in the constructor is stored here and is not
        /// passed through the base Control property.
        /// </summary>
        public override Font Font { get; set; }

        #endregion

        #region Constructor(s)

        public RockPaperScissorsPanel() : base()
        {
            // A missing table entry gives a null image, and FlipImage returns null for it, so the
            // null checks in drawing skip that hand.
            this.rockImage = ImageManager.GetImageFromBase64(ImageManager.GetImageHand("r"));
            this.cpuRockImage = FlipImage((Bitmap)this.rockImage);

            this.paperImage = ImageManager.GetImageFromBase64(ImageManager.GetImageHand("p"));
            this.cpuPaperImage = FlipImage((Bitmap)this.paperImage);

            this.scissorsImage = ImageManager.GetImageFromBase64(ImageManager.GetImageHand("s"));
            this.cpuScissorsImage = FlipImage((Bitmap)this.scissorsImage);

            this.Font = new Font(FontFamily.GenericSansSerif, 16f, FontStyle.Bold);
            // These names match the strings OnMouseClick passes to Play; GetImageFromHand accepts
            // both these names and their single-letter forms.
            this.rps = new RPSGame(new string[] { "scissors", "paper", "rock" });
            this.currentHumanHand = string.Empty;
        }

        #endregion

        #region Protected Members

        /// <summary>
        /// Each image is nulled after being disposed, so a repeated Dispose skips it, and the base
        /// class is disposed last.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (this.rockImage != null) this.rockImage.Dispose();
            this.rockImage = null;

            if (this.paperImage != null) this.paperImage.Dispose();
            this.paperImage = null;

            if (this.scissorsImage != null) this.scissorsImage.Dispose();
            this.scissorsImage = null;

            if (this.cpuRockImage != null) this.cpuRockImage.Dispose();
            this.cpuRockImage = null;

            if (this.cpuPaperImage != null) this.cpuPaperImage.Dispose();
            this.cpuPaperImage = null;

            if (this.cpuScissorsImage != null) this.cpuScissorsImage.Dispose();
            this.cpuScissorsImage = null;
            
            base.Dispose(disposing);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (this.rps == null) return;

            if (e.Button == MouseButtons.Right)
            {
                this.rps.Restart();
                this.Invalidate();
            }
            else if (e.Button == MouseButtons.Left)
            {
                // The hand is cleared first, so a click outside all three areas leaves no hand
                // selected.
                this.currentHumanHand = string.Empty;
                //
                // get the hand choice
                //
                if (this.rockArea.Contains(e.Location)) this.currentHumanHand = "rock";
                else if (this.paperArea.Contains(e.Location)) this.currentHumanHand = "paper";
                else if (this.scissorsArea.Contains(e.Location)) this.currentHumanHand = "scissors";
                else this.currentHumanHand = string.Empty;

                if (string.IsNullOrEmpty(this.currentHumanHand)) return;

                //
                // play the game!
                //
                this.rps.Play(this.currentHumanHand);
                // The time is stamped after Play, so the hands are drawn from this repaint onward.
                this.currentHandTimestamp = DateTime.UtcNow.ToOADate();
                this.StartResetTimer();

                //
                // redraw
                //
                this.Invalidate();
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // Each flag is recomputed on every move, so leaving a button clears its highlight.
            this.rockHover = this.rockArea.Contains(e.Location);
            this.paperHover = this.paperArea.Contains(e.Location);
            this.scissorsHover = this.scissorsArea.Contains(e.Location);
            if (this.rockHover || this.paperHover || this.scissorsHover) this.Cursor = Cursors.Hand;
            else this.Cursor = Cursors.Default;
            // The panel repaints on every mouse move, even when no hover state changed.
            this.Invalidate();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            this.rockArea = new Rectangle(10, 10, 30, 30);
            this.paperArea = new Rectangle(45, 10, 30, 30);
            this.scissorsArea = new Rectangle(80, 10, 30, 30);
            // Leaves 120 pixels on each side and 50 at top and bottom; for a 600x400 panel this
            // gives (120, 50, 360, 300), and a panel narrower than 240 gets a negative width.
            this.scoreArea = new Rectangle(120, 50, this.Width - 240, this.Height - 100);
            this.Invalidate();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
            pe.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            pe.Graphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic;

            // The buttons are drawn first, the hands next, and the score last, so the score text
            // paints over any hand image it overlaps.
            this.DrawChoices(pe.Graphics);
            this.DrawHumanHand(pe.Graphics);
            this.DrawCPUHand(pe.Graphics);
            this.DrawScore(pe.Graphics);
        }

        #endregion

        #region Private Members

        private void DrawScore(Graphics g)
        {
            if (g == null) return;
            if (this.rps == null) return;

            // Each label and its number are drawn into the same rectangle, and the newline places
            // the label on the first line and the number on the second; Near, Center and Far give
            // left, middle and right columns.
            using (StringFormat sf = new StringFormat())
            {
                sf.Alignment = StringAlignment.Near;
                g.DrawString("WINS" + Environment.NewLine, this.Font, Brushes.Black, this.scoreArea, sf);
                g.DrawString(Environment.NewLine + this.rps.Wins.ToString(), this.Font, Brushes.LimeGreen, this.scoreArea, sf);

                sf.Alignment = StringAlignment.Center;
                g.DrawString("DRAWS" + Environment.NewLine, this.Font, Brushes.Black, this.scoreArea, sf);
                g.DrawString(Environment.NewLine + this.rps.Draws.ToString(), this.Font, Brushes.Gray, this.scoreArea, sf);

                sf.Alignment = StringAlignment.Far;
                g.DrawString("LOSSES" + Environment.NewLine, this.Font, Brushes.Black, this.scoreArea, sf);
                g.DrawString(Environment.NewLine + this.rps.Losses.ToString(), this.Font, Brushes.Red, this.scoreArea, sf);
            }
        }

        private void DrawHumanHand(Graphics g)
        {
            if (g == null) return;
            if (this.rps == null) return;
            // A cleared timestamp hides the hand once CheckTimer ends.
            if (this.currentHandTimestamp <= 0) return;

            Image currImg = this.GetImageFromHand(this.currentHumanHand);
            if (currImg == null) return;

            // Drawn at natural size and anchored to the bottom-left corner.
            g.DrawImage(currImg, 0, this.Height - currImg.Height, currImg.Width, currImg.Height);

            currImg = null;
        }

        private void DrawCPUHand(Graphics g)
        {
            if (g == null) return;
            if (this.rps == null) return;
            if (this.currentHandTimestamp <= 0) return;

            // The isCPU flag selects the mirrored image, so the computer's hand faces the
            // player's.
            Image currImg = this.GetImageFromHand(this.rps.LastAIWeapon, true);
            if (currImg == null) return;

            // Anchored to the bottom-right corner.
            g.DrawImage(currImg, this.Width - currImg.Width, this.Height - currImg.Height, currImg.Width, currImg.Height);

            currImg = null;
        }

        /// <summary>
        /// Mirrors the bitmap horizontally pixel by pixel, writing source column i to column
        /// Width-1-i; with width 30, column 0 lands in column 29.
        /// </summary>
        private Bitmap FlipImage(Bitmap img)
        {
            Bitmap flippedImage = null;
            if (img == null) return flippedImage;

            flippedImage = new Bitmap(img.Width, img.Height);

            int x = img.Width - 1;

            for (int i = 0; i < img.Width; i++)
            {
                for (int j = 0; j < img.Height; j++)
                {
                    Color c = img.GetPixel(i, j);
                    flippedImage.SetPixel(x, j, c);
                }
                x--;
            }

            return flippedImage;
        }

        private void DrawChoices(Graphics g)
        {
            if (g == null) return;
            // Nothing is drawn unless all three button images loaded.
            if ((this.rockImage == null) || (this.paperImage == null) || (this.scissorsImage == null)) return;

            // Any exception while drawing is caught and ignored, so the buttons may be left partly
            // drawn.
            try
            {
                // A hovered button gets a solid black fill behind its image; the others get a
                // 2-pixel black outline.
                if (this.rockHover) g.FillRectangle(Brushes.Black, this.rockArea);
                else using (Pen pen = new Pen(Color.Black, 2)) { g.DrawRectangle(pen, this.rockArea); }
                g.DrawImage(this.rockImage, this.rockArea);

                if (this.paperHover) g.FillRectangle(Brushes.Black, this.paperArea);
                else using (Pen pen = new Pen(Color.Black, 2)) { g.DrawRectangle(pen, this.paperArea); }
                g.DrawImage(this.paperImage, this.paperArea);

                if (this.scissorsHover) g.FillRectangle(Brushes.Black, this.scissorsArea);
                else using (Pen pen = new Pen(Color.Black, 2)) { g.DrawRectangle(pen, this.scissorsArea); }
                g.DrawImage(this.scissorsImage, this.scissorsArea);
            }
            catch
            {

            }
        }

        /// <summary>
        /// An unrecognised or empty hand returns null, and the drawing methods then skip it.
        /// </summary>
        private Image GetImageFromHand(string hand, bool isCPU)
        {
            if ((hand == "rock") || (hand == "r")) return isCPU ? this.cpuRockImage : this.rockImage;
            else if ((hand == "paper") || (hand == "p")) return isCPU ? this.cpuPaperImage : this.paperImage;
            else if ((hand == "scissors") || (hand == "s")) return isCPU ? this.cpuScissorsImage : this.scissorsImage;
            else return null;
        }

        private Image GetImageFromHand(string hand)
        {
            return this.GetImageFromHand(hand, false);
        }

        private void StartResetTimer()
        {
            // A loop that is already running reads the newer timestamp, so a second loop is not
            // started.
            if (this.semaphore) return;
            this.semaphore = true;

            // BeginInvoke queues CheckTimer on the UI thread, so it starts only after the click
            // handler has returned.
            this.BeginInvoke(new CheckTimerCallback(CheckTimer));                        
        }

        private delegate void CheckTimerCallback();

        private void CheckTimer()
        {
            try
            {
                while (true)
                {
                    // 1/(24*60*20) of a day is 1/28800 of 86400 seconds, which is 3 seconds since
                    // the last play.
                    if ((DateTime.UtcNow.ToOADate() - this.currentHandTimestamp) > (1.0 / (24.0 * 60.0 * 20.0))) break;
                    System.Threading.Thread.Sleep(17);
                    // The loop runs on the UI thread, so DoEvents keeps painting and clicks
                    // working; a click here restamps the time and hits the semaphore check.
                    Application.DoEvents();                    
                }
                // Clearing the timestamp makes the next paint skip both hands.
                this.currentHandTimestamp = 0;
                this.Invalidate();
            }
            catch
            {

            }
            finally
            {
                // The flag is cleared even if the loop throws, so the next play can start a new
                // loop.
                this.semaphore = false;
            }
        }

        #endregion
    }
}

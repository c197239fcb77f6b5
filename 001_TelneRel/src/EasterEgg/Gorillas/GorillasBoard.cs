/*
 * Runs a two-player artillery game on an off-screen buffer. Each round builds a random skyline of
 * windowed buildings, sets a wind value, places two gorillas on rooftops and a sun, then
 * alternates throws until a banana hits a gorilla. All drawing goes to backScreen, the
 * BufferedGraphics surface, and ScrPaint copies it to the visible Graphics. Collisions are found
 * by reading pixel colours back from that buffer, so what is drawn is also the hit map. Angle and
 * speed come from GorillasPictureBox and scores go back to it. Initialize must succeed before
 * PlayGame, which blocks its thread with sleeps and polling loops driven by the ExitApp,
 * PaintRequest and KeyChar properties set from outside.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Threading;


namespace TelneRel.EasterEgg.Gorillas
{
    class GorillasBoard
    {
        // structure used in makecityscape.
        public struct XYPoint
        {
            /// <summary>
            /// XCoor is a building's left x and YCoor its roof y, in buffer pixels; MakeCityScape
            /// writes them and PlaceGorillas reads them.
            /// </summary>
            public int XCoor;
            public int YCoor;
        };

        private System.Random rnd;
        /// <summary>
        /// Initialize sets 9; Scl, DoExplosion and MakeCityScape branch on it.
        /// </summary>
        private int Mode;

        [DllImport("gdi32.dll", EntryPoint = "GetPixel", SetLastError = true)]
        public static extern uint GetPixel(IntPtr hdc, int nXPos, int nYPos);

        /// <summary>
        /// Count of buildings made by MakeCityScape, which is also the index of the rightmost one
        /// because BCoor is filled from index 1.
        /// </summary>
        private int LastBuilding;
        /// <summary>
        /// SunPosRect is set by DoSun and the gorilla rectangles by PlaceGorillas; PlotShot tests
        /// banana sample points against all three.
        /// </summary>
        private Rectangle SunPosRect;
        private Rectangle GorillaP1PosRect;
        private Rectangle GorillaP2PosRect;
        /// <summary>
        /// GHeight (55) is the lowest a building may be and sets the cap Height - GHeight - 5; Wind
        /// is the round's horizontal acceleration term; PlayerHit is PlotShot's last result, -1 or
        /// the hit gorilla's index.
        /// </summary>
        private int GHeight, Wind, PlayerHit, Width, Height;

        /// <summary>
        /// Set from another thread to stop; the polling loops here check it and return.
        /// </summary>
        public bool ExitApp { get; set; }
        /// <summary>
        /// Set by the form's Paint handler; the waiting loops clear it and re-render the buffer.
        /// </summary>
        public bool PaintRequest { get; set; }

        /// <summary>
        /// Zero means no key yet; SparklePause resets it and waits for a form key event to change
        /// it.
        /// </summary>
        public char KeyChar { get; set; }

        /// <summary>
        /// Top-left of each gorilla sprite, index 0 for the left player and 1 for the right.
        /// </summary>
        private int[] GorillaX = new int[2], GorillaY = new int[2];
        /// <summary>
        /// Set when a banana enters the sun rectangle, so PlayGame redraws the plain sun after the
        /// shot.
        /// </summary>
        private bool SunHit = false;
        private Color SunColor = Color.Yellow, ExplosionColor = Color.Orange, BackColor = Color.Blue;

        /// <summary>
        /// Gorillas are drawn and erased as BuildWidth + 1 = 31 pixel squares, and PlaceGorillas
        /// raises them that far above the roof; TallStart is the base unit for explosion radii and
        /// the banana probe offsets.
        /// </summary>
        private const int BuildWidth = 30;
        private const int TallStart = 4;

        private double gravity = 9.8, pi;

        
        private int NumGames = 3;
        private GorillasPictureBox pBox = null;

        private int[] TotalWins;
        private Graphics backScreen = null;
        private Graphics screenPlain = null;
        private BufferedGraphics grafx = null;
        /// <summary>
        /// Key B0 to B3 are the banana frames used by DrawBanana, GS, GL and GR the gorilla images
        /// used by DrawGorilla, SH and SO the sun images used by DoSun; the indexer throws
        /// KeyNotFoundException for an absent key.
        /// </summary>
        private Dictionary<string, Image> panelViews = new Dictionary<string, Image>();

        /// <summary>
        /// Only records size and sprites; nothing can be drawn until Initialize supplies the
        /// surfaces.
        /// </summary>
        public GorillasBoard(Size sz, Dictionary<string, Image> views)
        {
            BackColor = Color.Blue;
            panelViews = views;
                
            TotalWins = new int[2];
            pi = 4 * Math.Atan(1);

            Width = sz.Width;
            Height = sz.Height;

            GHeight = 55;

        }

        /// <summary>
        /// Returns false, leaving the board unable to draw, if any argument is null; on success
        /// Mode becomes 9 and backScreen is taken from the buffer.
        /// </summary>
        public bool Initialize(GorillasPictureBox box, Graphics screen, BufferedGraphics g)
        {
            if (box == null) return false;
            if (screen == null) return false;
            if (g == null) return false;
            pBox = box;
            screenPlain = screen;
            grafx = g;
            Mode = 9;
            if (grafx != null)
                backScreen = grafx.Graphics;

            return true;
        }


        /// <summary>
        /// the main game loop.
        /// </summary>
        public void PlayGame()
        {
            if (backScreen == null) return;

            // Index 0 is never written: MakeCityScape fills from index 1.
            XYPoint[] bCoor = new XYPoint[30];// (x,y)

            TotalWins = new int[2];
            // Starting at 1 means the first flip in the turn loop gives player 0 the first throw;
            // the value carries over rounds, so the next round continues the alternation after
            // whoever threw last.
            int playerNum = 1;
            bool over;
            int currPlayerNum = 0;

            playerNum = 1; // 1 for QBasic
            UpdateScore();

            for (int looptimes = 1; looptimes <= NumGames; looptimes++)
            {
                if (ExitApp) return;
                backScreen.Clear(BackColor);

                // Reseeded from the current millisecond (0 to 999) so each round gets a new
                // skyline, wind and gorilla spots.
                rnd = new Random(DateTime.UtcNow.Millisecond);

                // Order matters: PlaceGorillas reads the building coordinates MakeCityScape
                // writes, and the sun is drawn after both so it sits on top.
                MakeCityScape(bCoor);

                PlaceGorillas(bCoor);

                DoSun(false);

                over = false;
                while (!over)
                {
                    if (ExitApp) return;
                    playerNum = 1 - playerNum;
                    currPlayerNum = playerNum;

                    ScrPaint();

                    // DoShot returns true once a gorilla is hit, which ends the round.
                    over = DoShot(currPlayerNum, GorillaX[currPlayerNum], GorillaY[currPlayerNum]);

                    if (ExitApp) return;
                    // A shot that crossed the sun left the open-mouth image; this restores the
                    // plain one.
                    if (SunHit) DoSun(false);

                    if (over)
                        UpdateScores(TotalWins, currPlayerNum);
                    //replaces GOTO UPDATESCORES:
                }

                if (ExitApp) return;
                Sleep(1000);
            }

            if (ExitApp) return;
            // After the last round, show the final buffer and wait for a key.
            ScrPaint();

            SparklePause();

        }

        /// <summary>
        /// Copies the whole back buffer to the visible surface; drawing is not seen until a later
        /// call here.
        /// </summary>
        private void ScrPaint()
        {
            if (grafx == null) return;
            if (screenPlain == null) return;
            if (!ExitApp)
                grafx.Render(screenPlain);
        }

        // QBasic 
        private void SparklePause()
        {
            // Busy-waits without sleeping until a key event makes KeyChar nonzero or ExitApp is
            // set, re-rendering when a paint was requested.
            KeyChar = (char)0;
            while (KeyChar == 0)
            {
                if (ExitApp) return;
                if (PaintRequest)
                {
                    PaintRequest = false;
                    ScrPaint();
                }
            }
        }

        /// <summary>
        /// With Mode 9 this truncates n toward zero, e.g. Scl(4.7f) is 4; with Mode 1 non-integers
        /// are first lowered by 1 and the result halved, e.g. Scl(9) is (int)4.6 = 4.
        /// </summary>
        private int Scl(float n)
        {

            if (n != Convert.ToInt32(n))
            {
                if (Mode == 1) n -= 1; //EGA hi-res
            }
            if (Mode == 1) return (int)(n / 2.0 + 0.1);
            return (int)n;
        }

        /// <summary>
        /// Picks the gorilla by which half of the screen x lies in, not by hit rectangle, animates
        /// over it and returns its index (0 left, 1 right), which PlotShot passes on as the hit
        /// player.
        /// </summary>
        private int ExplodeGorilla(float x, float y)
        {
            // With Mode 9, D = 12 + 5 = 17 and d2 = 5 + 5 = 10: offsets from the sprite's top-left
            // to the blast centre.
            float D = Scl(TallStart * 3) + 5;
            float d2 = Scl(5) + 5;

            // Scale against a 320 by 200 layout; a 640 by 400 board gives 2 for both.
            float scaleW = (float)(((double)Width) / 320);
            float scaleH = (float)(((double)Height) / 200);

            int GorNum;
            if (x < ((double)Width) / 2) GorNum = 0; else GorNum = 1;

            // Growing orange rings; with scaleW 2 radii run 1 to 16.
            for (int i = 1; i <= 2 * TallStart * scaleW; i++)
            {
                ScrPaint();
                CIRCLE(GorillaX[GorNum] + 3.5f * scaleW + d2 + 3, GorillaY[GorNum] + 7 * scaleH + D - 5, i, ExplosionColor);
                Sleep(5);
            }

            // Erases with background rings: a shrinking set below (radius 17 - i while i < 16 when
            // scaleW is 2) and a growing set at the centre up to 32.
            for (int i = 1; i <= 2 * TallStart * 2 * scaleW; i++)
            {
                ScrPaint();

                if (i < TallStart * 2 * scaleW)
                    CIRCLE(GorillaX[GorNum] + 3.5f * scaleW + d2, GorillaY[GorNum] + 7 * scaleH + D, (int)(TallStart * 2 * scaleW + 1) - i, BackColor);

                CIRCLE(GorillaX[GorNum] + 3.5f * scaleW + d2, GorillaY[GorNum] + D, i, BackColor);
                Sleep(5);
            }

            // Background rings shrink from 3 * 4 * 2 * (int)scaleW, 48 for scaleW 2, down to 1;
            // the cast truncates, so scaleW 1.5 gives 24.
            for (int i = 3 * TallStart * 2 * ((int)scaleW); i >= 1; i += -1)
            {
                ScrPaint();
                CIRCLE(GorillaX[GorNum] + 3.5f * scaleW + d2, GorillaY[GorNum] + D, i, BackColor);
                Sleep(5);
            }

            return GorNum;
        }

        /// <summary>
        /// Outline only, centred on (x, y) with radius r, drawn to the back buffer with a pen
        /// disposed at once.
        /// </summary>
        void CIRCLE(float x, float y, int r, Color iColor)
        {
            if (backScreen == null) return;

            RectangleF drawRect = new RectangleF(x - r, y - r, r * 2, r * 2);

            using (Pen cPen = new Pen(iColor))
            {
                backScreen.DrawEllipse(cPen, drawRect);
            }
        }

        /// <summary>
        /// Animates one throw and returns the index of the gorilla hit, or -1 if the banana left
        /// the screen, hit a building or ExitApp stopped the loop. Angle arrives in degrees with 0
        /// pointing right; DoShot has already mirrored it for the right player.
        /// </summary>
        private int PlotShot(int StartX, int StartY, double Angle, float Velocity, int PlayerNum)
        {

            int Radius;
            double XV, YV, ct, tt;

            double xcoor = 0.0, ycoor = 0.0, shotTime = 0.0;

            // Degrees to radians, e.g. 45 becomes about 0.785.
            Angle = (float)(Angle / 180.0 * pi);

            Radius = Mode % 7; // was 9, but 7 is easier to touch the target

            // Screen y grows downward, so YV is subtracted below to make positive angles rise.
            XV = Math.Cos(Angle) * Velocity;
            YV = Math.Sin(Angle) * Velocity;

            ct = StartX;
            tt = StartY;

            // Shows the throwing pose for 100 ms, then returns to idle.
            if (PlayerNum == 0)
                DrawGorilla(StartX, StartY, eModoGorilla.ArmLe);
            else
                DrawGorilla(StartX, StartY, eModoGorilla.ArmRi);

            // Preview Shot.
            ScrPaint();
            Sleep(100);
            DrawGorilla(StartX, StartY,  eModoGorilla.Idle);
              
            int hitGorilla = -1;

            int TallStartY, TallStart2;
            // 4 with Mode 9; also the offset added to the explosion point.
            TallStartY = Scl(4);
            TallStart2 = Scl(9) * (2 - PlayerNum);

            bool Hit = false; //SCREEN hit

            bool SunHitMouth = false;

            bool yes = true;

            int OldDir = 0;
            int DirX = 0;
            bool DidBan = false;
            bool gorillaHit = false;


            int xfact;
            int xstep;
            int yfy;


            // The launch point sits TallStartY + 3 = 7 pixels above the given y.
            int xcenter = StartX;
            int ycenter = StartY - TallStartY - 3;


            if (PlayerNum == 2)
            {
                xcenter += Scl(TallStart * 6 + 1);
                xstep = Scl(TallStart);
            }
            else
                xstep = Scl(-TallStart);

            if (Velocity< 2 )
            {
                xcoor = StartX;
                ycoor = StartY;
            }

                // One pass is a 20 ms frame; time advances by 0.1 per frame whether or not the
                // banana is on screen.
                while (!Hit & yes)
            {
                if (ExitApp)
                {
                    break;
                }
                Sleep(20);

                // The previous frame is erased before the new position is sampled, so the banana's
                // own pixels are never read as a hit.
                if (DidBan)
                {
                    DidBan = false;
                    DrawBanana((float)ct, (float)tt, OldDir, false);
                }

                // Horizontal: XV * t plus wind acceleration Wind / 5; Wind 5 at t = 2 adds 0.5 * 1
                // * 4 = 2 pixels.
                xcoor = xcenter + XV * shotTime + .5 * (Wind / 5.0) * Math.Pow(shotTime, 2);
                // Vertical: -YV * t + 0.5 * 9.8 * t^2, scaled by Height / 350; YV 50, t = 1 and
                // Height 400 give -45.1 * 1.14, about 51 pixels above the start.
                ycoor = ycenter + (-1 * (YV * shotTime) + .5 * gravity * Math.Pow(shotTime, 2)) * (((double)Height) / 350);
                

                // Leaving the left, right or bottom edge ends the flight; above the top is
                // allowed, and the y > 0 test below skips sampling there so the banana can come
                // back down.
                if (xcoor >= Width - Scl(10) | xcoor <= 3 | ycoor >= Height - 3)
                    yes = false;

                if (yes && ycoor > 0)
                {
                    // Samples move by xstep (-4) and 6 down until xfact reaches Scl(TallStart) =
                    // 4: for player 0 the offsets are (16,0), (12,6), (8,12); for player 1 only
                    // (8,0).
                    yfy = 0;
                    xfact = Scl(TallStart * 2 * (2 - PlayerNum));
                    do 
                    {
                        Color pixel = Point((int)(xcoor + xfact), (int)(ycoor + yfy));
                        // Color equality also compares how a colour was made, so a named
                        // Color.Blue would not equal the ARGB value Point builds; the field is
                        // replaced by the same blue as an ARGB colour.
                        BackColor = Color.FromArgb(255, 0, 0, 255);

                        if (pixel == BackColor)
                        {
                            // Background: no hit, and once a sample is outside the sun again the
                            // banana is shown again.
                            Hit = false;
                            
                            if (SunHitMouth)
                            {
                                if (!SunPosRect.Contains((int)(xcoor + xfact), (int)(ycoor + yfy)))
                                    SunHitMouth = false;
                            }
                        }
                        else if (SunPosRect.Contains((int)(xcoor + xfact), (int)(ycoor + yfy)))
                        {
                            // A non-background pixel inside the sun rectangle counts as the sun,
                            // not an obstacle; the open-mouth image is drawn once per shot because
                            // DoShot clears SunHit.
                            if (!SunHit)
                                DoSun(true);
                            SunHit = true;

                            SunHitMouth = true;
                        }
                        else if (pixel != Color.FromArgb(255, 0, 0, 0))
                        {
                            // Any other colour except black is a solid hit; black, such as the dot
                            // left by DoExplosion, is passed through.
                            Hit = true;
                        }

                        // A point inside a gorilla rectangle is a gorilla hit whatever its colour.
                        if (GorillaP1PosRect.Contains((int)(xcoor + xfact), (int)(ycoor + yfy))
                            | GorillaP2PosRect.Contains((int)(xcoor + xfact), (int)(ycoor + yfy)))
                        {
                            gorillaHit = true;
                            Hit = true;
                        }

                        xfact =  xfact + xstep;
                        yfy = yfy + Scl(6);
                    } while (!(Hit | xfact == Scl(TallStart)));

                    if (!SunHitMouth & !Hit)
                    {
                        // Picks banana frame 0 to 3, cycling roughly every 0.1 of flight time.
                        DirX = (int)((shotTime * 10) % 4);
                        DrawBanana((float)xcoor, (float)ycoor, DirX, true);
                        DidBan = true;
                    }

                    // Remembers where the frame was drawn so the next pass can erase it.
                    ct = xcoor;
                    tt = ycoor;
                    OldDir = DirX;

                }

                shotTime = shotTime + .1f;
                
                ScrPaint();
            }


            // A building hit makes a crater 4 pixels right of and below the banana point; a
            // gorilla hit lets ExplodeGorilla choose the side and supply the return value.
            if (!gorillaHit & Hit)
            {
                DoExplosion((float)(xcoor + TallStartY), (float)(ycoor + TallStartY));
            }
            else if (gorillaHit & Hit)
                hitGorilla = ExplodeGorilla((float)xcoor, (float)ycoor);

            return hitGorilla;
        }

        /// <summary>
        /// While one DoExplosion runs, another call returns without drawing.
        /// </summary>
        bool semaphore = false;
        private void DoExplosion(float x, float y)
        {
            if (backScreen == null) return;

            int radius;
            float stepSize = 0;
            radius = 10;
            if (semaphore) return;
            semaphore = true; 

            // Only Mode 9 gives a positive step, which the ring loops count by from 0 to 10 and
            // back.
            if (Mode == 9)
                stepSize = 1.0f;

            for (float i = 0; (stepSize >= 0) ? (i <= radius) : (i >= radius); i += stepSize)
            {
                RectangleF drawRect = new RectangleF(x - i, y - i, i * 2, i * 2);

                using (Pen cPen = new Pen(ExplosionColor))
                {
                    backScreen.DrawEllipse(cPen, drawRect);
                }
                ScrPaint();
            }

            // Leaves a one-pixel black dot at the centre, which PlotShot treats as passable.
            RectangleF dRect = new RectangleF(x, y, 1, 1);
            using (Pen cPen = new Pen(Color.Black))
            {
                backScreen.DrawEllipse(cPen, dRect);
            }

            // Erases the rings with background colour, outermost first, 5 ms apart.
            for (float i = radius; ((-1 * stepSize) >= 0) ? (i <= 0) : (i >= 0); i += -1 * stepSize)
            {
                RectangleF drawRect = new RectangleF(x - i, y - i, i * 2, i * 2);

                using (Pen cPen = new Pen(BackColor))
                {
                    backScreen.DrawEllipse(cPen, drawRect);
                }

                ScrPaint();
                Sleep(5);
            }

            semaphore = false;
        }

        /// <summary>
        /// Blocks only the calling game thread.
        /// </summary>
        private void Sleep(int t)
        {
            Thread.Sleep(t);
        }

        /// <summary>
        /// GetPixel returns COLORREF as 0x00BBGGRR. Red is the low byte, which is why the bytes are
        /// reordered here. Off Windows there is no gdi32: the pixel is read from the buffer's own
        /// bitmap, white outside it as GetPixel's CLR_INVALID reads.
        /// </summary>
        private Color Point(int x, int y)
        {
            if (backScreen == null) return BackColor;

            if (Environment.OSVersion.Platform != PlatformID.Win32NT)
            {
                Bitmap buffer = typeof(BufferedGraphics).GetField("membmp", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)?.GetValue(grafx) as Bitmap;
                if (buffer == null || x < 0 || y < 0 || x >= buffer.Width || y >= buffer.Height) return Color.FromArgb(255, 255, 255);
                Color c = buffer.GetPixel(x, y);
                return Color.FromArgb(c.R, c.G, c.B);
            }

            // GDI+ does not allow other drawing on backScreen while its HDC is held, so it is
            // released right after the single read.
            IntPtr pDC = backScreen.GetHdc();
            uint pixel = GetPixel(pDC, x, y);
            backScreen.ReleaseHdc();

            return Color.FromArgb(Convert.ToInt32(pixel & 0x000000FF),
                                 Convert.ToInt32((pixel & 0x0000FF00) >> 8),
                                 Convert.ToInt32((pixel & 0x00FF0000) >> 16));
        }

        // QBasic
        private bool DoShot(int PlayerNum, int x, int y)
        {
            // Returns true when the throw hit either gorilla, false on a miss, on a missing
            // picture box or on ExitApp.
            bool done = false;
            if (ExitApp) return done;

            if (pBox == null) return done;

            // Asks the picture box to collect this player's angle and speed; the loop below polls
            // EndInAngle without sleeping, re-rendering on paint requests.
            pBox.InsertData(PlayerNum, GorillasPictureBox.TypeParameter.Angle);

            do
            {
                if (PaintRequest)
                {
                    PaintRequest = false;
                    ScrPaint();
                }
            } while (!(pBox.EndInAngle | ExitApp));

            if (ExitApp) return done;

            float ang = pBox.GetAngle(PlayerNum);
            float vel = pBox.GetSpeed(PlayerNum);

            // The right player's angle is mirrored, e.g. 60 becomes 120, so the throw goes left.
            if (PlayerNum == 1) ang = 180 - ang;

            SunHit = false;
            PlayerHit = PlotShot(x, y, ang, vel, PlayerNum);
            if (PlayerHit < 0) done = false;
            else
            {
                done = true;
                // A self-hit gives the dance to the other player; PlayerHit keeps the hit index
                // for UpdateScores.
                if (PlayerHit == PlayerNum) PlayerNum = 1 - PlayerNum;
                VictoryDance(PlayerNum);
            }

            return done;
        }

        /// <summary>
        /// Draws the sun 10 pixels left of the top centre and resizes SunPosRect to the image, so
        /// PlotShot's sun test matches what is shown.
        /// </summary>
        private void DoSun(bool Mouth)
        {
            if (backScreen == null) return;

            int x2, y2;
            x2 = Width / 2;
            y2 = 0;

            x2 -= 10;

            Image a = null;

            if (!Mouth)
            {
                a = panelViews["SH"];
            }
            else
            {
                a = panelViews["SO"];
            }

            SunPosRect = new Rectangle(x2, y2, a.Width, a.Height);
            backScreen.DrawImage(a, SunPosRect);

        }

        /// <summary>
        /// About 4.5 seconds: a 0.5 s pause, then four left and right pose swaps of 0.5 s each.
        /// </summary>
        private void VictoryDance(int Player)
        {
            Sleep(500);

            for (int i = 1; i <= 4; i++)
            {
                DrawGorilla(GorillaX[Player], GorillaY[Player],  eModoGorilla.ArmLe);
                ScrPaint();
                Sleep(500);
                DrawGorilla(GorillaX[Player], GorillaY[Player], eModoGorilla.ArmRi);
                ScrPaint();
                Sleep(500);
            }
        }

        /// <summary>
        /// With bc true draws frame r (0 to 3) scaled to 11 by 10 pixels, and any other r draws
        /// nothing; with bc false fills that box with background, which is how PlotShot erases the
        /// last frame.
        /// </summary>
        private void DrawBanana(float xc, float yc, int r, bool bc)
        {
            if (backScreen == null) return;

            if (bc)
            {
                Image bananaImage = null;

                if (r == 0)
                    bananaImage =   panelViews["B0"];
                else if (r == 1)
                    bananaImage = panelViews["B1"];
                else if (r == 2)
                    bananaImage = panelViews["B2"];
                else if (r == 3)
                    bananaImage = panelViews["B3"];
                else
                    return;

                backScreen.DrawImage(bananaImage, xc, yc, 11f, 10f);
                bananaImage = null;
            }
            else
            {
                using (SolidBrush cBrush = new SolidBrush(BackColor))
                {
                    backScreen.FillRectangle(cBrush, xc, yc, 11f, 10f);
                }
            }
        }


        /// <summary>
        /// n is the number of possible results. (1..n)
        /// </summary>
        /// <param name="n"></param>
        /// <returns></returns>
        private int FnRan(int n)
        {
            // Random.Next(n) gives 0 to n - 1, so FnRan(6) yields 1 to 6.
            return rnd.Next(n) + 1;
        }

        private Color FnRanColor(int n)
        {
            // The index picks from the ten colours below: n 7 gives Red to DarkGray, n 6 Red to
            // Orange; an index past 9 returns White.
            int x = rnd.Next(n);

            switch (x)
            {
                case 0:
                    return Color.Red;
                case 1:
                    return Color.Bisque;
                case 2:
                    return Color.Cyan;
                case 3:
                    return Color.Brown;
                case 4:
                    return Color.Cornsilk;
                case 5:
                    return Color.Orange;
                case 6:
                    return Color.DarkGray;
                case 7:
                    return Color.Beige;
                case 8:
                    return Color.Aquamarine;
                case 9:
                    return Color.DimGray;
            }
            return Color.White;
        }



        /// <summary>
        /// Fills the buffer left to right with buildings, records each one's left x and roof y,
        /// sets LastBuilding, then picks the wind and draws its arrow.
        /// </summary>
        private void MakeCityScape(XYPoint[] BCoor)
        {
            if (backScreen == null) return;

            int Leaning = 0;
            int DirFact = 2;
            // TheWay sets the skyline shape: 1 climbs by 10 per building, 2 falls by 10, 3 to 5
            // rise by 20 up to the middle and fall after it, 6 falls to the middle and rises
            // after; Leaning is the height offset it steers.
            int TheWay = FnRan(6);

            if (TheWay == 1 || TheWay == 3 || TheWay == 4 || TheWay == 5)
                Leaning = 15;
            else if (TheWay == 2 || TheWay == 6)
                Leaning = 90;


            int index;

            int atY = Height;
            int improveY = 10;
            int MaxWidth = 27;

            int MaxHeight = 120;
            int CWidth = 3;
            int CHeight = 6;

            int WinStepY = 15;

            int WinStepX = 10;

            index = 1;
            do
            {
                if (TheWay == 1)
                    Leaning += improveY;
                else if (TheWay == 2)
                    Leaning -= improveY;
                else if (TheWay == 3 || TheWay == 4 || TheWay == 5)
                {
                    if (DirFact > Width / 2)
                        Leaning -= 2 * improveY;
                    else
                        Leaning += 2 * improveY;
                }
                else if (TheWay == 6)
                {
                    if (DirFact > Width / 2)
                        Leaning += 2 * improveY;
                    else
                        Leaning -= 2 * improveY;
                }

                // 28 to 54 pixels, cut so the building ends 2 pixels short of the right edge.
                int BWidth = (FnRan(MaxWidth)) + MaxWidth;

                if (DirFact + BWidth > Width)
                    BWidth = Width - DirFact - 2;

                // Random 1 to 120 plus Leaning, then clamped: at least 10, Height - 60 if above
                // Height - 55, and never under GHeight; the last clamp wins, e.g. -5 ends at 55.
                int BHeight = (FnRan(MaxHeight)) + Leaning;

                if (BHeight < improveY) BHeight = improveY;

                if (BHeight > (Height - GHeight))
                    BHeight = (Height - GHeight) - 5;
                if (BHeight < GHeight)
                    BHeight = GHeight;

                BCoor[index].XCoor = DirFact;
                BCoor[index].YCoor = atY - BHeight;

                Color des = FnRanColor(7);

                // Filled 10 pixels short of the bottom, leaving the strip where the wind arrow is
                // drawn.
                Rectangle drawRect = new Rectangle(DirFact, atY - BHeight, BWidth, BHeight - 10);

                using (SolidBrush cBrush = new SolidBrush(des))
                {
                    backScreen.FillRectangle(cBrush, drawRect);
                }

                int wx;
                Color color;

                // Windows are 3 by 6, in columns every 10 pixels from 3 inside the left edge and
                // rows every 15 pixels from 3 below the roof, stopping 17 pixels above the bottom.
                wx = DirFact + 3;
                do
                {
                   
                    for (int wy = BHeight - 3; wy >= 17; wy += -WinStepY)
                    {
                        
                        
                        // In Mode 9 each window has even odds of getting one of six colours or the
                        // background colour.
                        if (Mode == 9)
                        {
                            if (FnRan(2) == 1)
                                color = FnRanColor(6);
                            else
                                color = BackColor;
                        }
                        else color = FnRanColor(6);

                        drawRect = new Rectangle(wx, atY - wy, CWidth, CHeight);
                        using (SolidBrush cBrush = new SolidBrush(color))
                        {
                            backScreen.FillRectangle(cBrush, drawRect);
                        }
                    }

                    wx = wx + WinStepX;
                }
                while (wx < DirFact + BWidth - 3);

                // The next building starts after a 2-pixel gap; building stops once the left edge
                // passes Width - 10.
                DirFact = DirFact + BWidth + 2;
                index++;
            }
            while (DirFact <= Width - improveY);

            // index was stepped past the last building, so this is both the count and the
            // rightmost index.
            LastBuilding = index - 1;

            // Wind starts at -4 to 5; one time in three it is pushed further the same way by 1 to
            // 10, with 0 pushed negative, giving -14 to 15.
            Wind = FnRan(10) - 5;
            if (FnRan(3) == 1)
            {
                if (Wind > 0)
                    Wind = Wind + FnRan(10);
                else
                    Wind = Wind - FnRan(10);
            }

            int WSize, QRx;

            if (Wind != 0)
            {
                // 3 pixels per unit of wind times the integer ratio Width / 320; Width 640 and
                // Wind 4 give an arrow 24 pixels right of centre.
                WSize = Wind * 3 * (Width / 320);

                Pen cPen = new Pen(ExplosionColor);
                try
                {
                    backScreen.DrawLine(cPen, Width / 2, Height - 5, (Width / 2) + WSize, Height - 5);
                    // The arrowhead barbs slant back toward the centre.
                    if (Wind > 0)
                        QRx = -2;
                    else QRx = 2;


                    backScreen.DrawLine(cPen, Width / 2 + WSize, Height - 5, (Width / 2) + WSize + QRx, Height - 5 - 2);
                    backScreen.DrawLine(cPen, Width / 2 + WSize, Height - 5, (Width / 2) + WSize + QRx, Height - 5 + 2);
                }
                finally
                {
                    cPen.Dispose();
                }

            }

        }

        /// <summary>
        /// Player 0 stands on building 2 or 3 and player 1 on LastBuilding - 1 or LastBuilding - 2,
        /// centred on the roof and lifted 31 pixels so the sprite rests on it.
        /// </summary>
        private void PlaceGorillas(XYPoint[] BCoor)
        {
            if (backScreen == null) return;

            int GSize = 15;  // half of good glance
            int xDif = BuildWidth + 1;

            float scaleW = (float)(((double)Width) / 320);
            float scaleH = (float)(((double)Height) / 200);

            int build;
            int BuildX;
            for (int j = 0; j < 2; j++)
            {
                if (j == 0)
                    build = FnRan(2) + 1;
                else
                    build = LastBuilding - FnRan(2);

                // BuildX is the distance to the next building's left edge, its width plus the gap;
                // x 100 with the next at 140 gives GorillaX 100 + 20 - 15 = 105.
                BuildX = BCoor[build + 1].XCoor - BCoor[build].XCoor;
                GorillaX[j] = BCoor[build].XCoor + (BuildX / 2) - GSize;
                GorillaY[j] = BCoor[build].YCoor - xDif;

                backScreen.CompositingQuality = CompositingQuality.AssumeLinear;

                DrawGorilla(GorillaX[j], GorillaY[j], eModoGorilla.Idle);

                // Hit rectangles use GS's own pixel size, while DrawGorilla scales each pose to 31
                // by 31.
                Image gorillaImage = panelViews["GS"];
                if (j == 0)
                    GorillaP1PosRect = new Rectangle(GorillaX[j], GorillaY[j], gorillaImage.Width, gorillaImage.Height);
                else
                    GorillaP2PosRect = new Rectangle(GorillaX[j], GorillaY[j], gorillaImage.Width, gorillaImage.Height);

                gorillaImage = null;

            }
        }

        /// <summary>
        /// Pose passed to DrawGorilla; Clear only erases.
        /// </summary>
        enum eModoGorilla
        {
            ArmLe,
            ArmRi,
            Idle,
            Clear
        };

        /// <summary>
        /// Erases the 31 by 31 square with background first so a pose change leaves no trace, then
        /// draws the chosen sprite scaled into it.
        /// </summary>
        private void DrawGorilla(int x, int y, eModoGorilla Modo)
        {
            if (backScreen == null) return;

            // QBasic: Overwrites the previous picture with the background colour
            using (SolidBrush cBrush = new SolidBrush(BackColor))
            {
                backScreen.FillRectangle(cBrush, x, y, BuildWidth + 1, BuildWidth + 1);
            }

            switch (Modo)
            {
                case eModoGorilla.Idle:
                    backScreen.DrawImage(panelViews["GS"], x, y, BuildWidth + 1, BuildWidth + 1);
                    break;
                case eModoGorilla.ArmLe:
                    backScreen.DrawImage(panelViews["GL"], x, y, BuildWidth + 1, BuildWidth + 1);
                    break;
                case eModoGorilla.ArmRi:
                    backScreen.DrawImage(panelViews["GR"], x, y, BuildWidth + 1, BuildWidth + 1);
                    break;
                case eModoGorilla.Clear:
                    break;
            }
        }

        // QBasic
        private void UpdateScore()
        {
            if (pBox == null) return;

            // Sends left wins, the text >Score<, then right wins, e.g. 2>Score<1.
            pBox.InsertScore(TotalWins[0] + ">Score<" + TotalWins[1]);
        }

        // place the score for the correct gorilla
        private void UpdateScores(int[] Record, int PlayerNum)
        {
            // PlayerHit equal to the shooter means a self-hit, crediting the other player;
            // Math.Abs(PlayerNum - 1) is 1 - PlayerNum for 0 and 1.
            if (PlayerHit == PlayerNum) Record[Math.Abs(PlayerNum - 1)]++; //that player smashed himself!
            else Record[PlayerNum]++;

            UpdateScore();
        }
    }
}

/*
 * Hosts an Uno game run by GameManager inside a picture box and turns mouse clicks into the human
 * player's moves. It draws the piles, hands, player names, a color picker and the winner screen.
 * InitGame replaces the manager and subscribes to its turn, card and message events. ParentKeyUp
 * takes 2 to 4 players from the keyboard and restarts, and StartGame hands control to
 * manager.PlayGame. On a turn change the handler stays in a sleep-and-DoEvents loop, so clicks are
 * still handled until humanPlayed is set or, on a CPU turn, a second passes. Card areas are drawn
 * at half scale, so their rectangles and click points use doubled coordinates.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Threading;
using System.Windows.Forms;


namespace TelneRel.EasterEgg.Uno
{

    #region UnoPictureBox
    internal class UnoPictureBox : PictureBox
    {
        /// <summary>
        /// Null before the first InitGame and after DeInitialize; the paint and click handlers
        /// return early while it is null.
        /// </summary>
        private GameManager manager = null;
        /// <summary>
        /// True while the start prompt is shown; the players, hands, color picker and winner
        /// drawing methods do nothing then.
        /// </summary>
        private Boolean startGame = false;
        /// <summary>
        /// Set by a click that completes the human's move; WaitPlayer polls it and
        /// Manager_PlayerTurnChanged clears it afterwards.
        /// </summary>
        private Boolean humanPlayed = false;
        private String displayMessage = String.Empty;
        /// <summary>
        /// Accepted range is 2 to 4; InitGame does nothing for other values.
        /// </summary>
        private Int32 numberPlayers = 4;
        /// <summary>
        /// These rectangles are in the doubled space used while OnPaint scales by 0.5, the same
        /// space as the doubled click point.
        /// </summary>
        private Rectangle drawPileArea = Rectangle.Empty;
        private Rectangle discardPileArea = Rectangle.Empty;
        /// <summary>
        /// Rebuilt on each paint with one rectangle per human card in drawing order, so clicks are
        /// tested against the last painted layout.
        /// </summary>
        private List<Rectangle> playerCardsArea = new List<Rectangle>();
        private List<Rectangle> colorsArea = new List<Rectangle>();
        /// <summary>
        /// Set after a wild card is picked; the next click must land on one of the four squares in
        /// colorsArea.
        /// </summary>
        private Boolean colorChoice = false;
        private CardColor colorChoose = CardColor.Wild;
        /// <summary>
        /// The wild card waiting for its color between the two clicks.
        /// </summary>
        private Card cardChoose = null;

        public UnoPictureBox()
        {
            // Improve Painting
            DoubleBuffered = true;

            Font = new Font("Segoe UI", 9F, FontStyle.Bold, GraphicsUnit.Point, ((Byte)(0)));
        }

        public void DeInitialize()
        {
            // Returns early when there is no manager, so it can run before the first game and
            // again from Dispose.
            if (manager == null) return;
            // Handlers are detached before Dispose so the old manager no longer calls into this
            // control.
            manager.PlayerTurnChanged -= Manager_PlayerTurnChanged;
            manager.PlayerCardThrown -= Manager_PlayerCardThrown;
            manager.MessageArrived -= Manager_MessageArrived;
            manager.Dispose();
            manager = null;
        }

        public Boolean Initialize()
        {
            // Leaves the start prompt on screen; play begins only when StartGame runs, as
            // ParentKeyUp does.
            InitGame();
            DisplayStartGame();
            return true;
        }

        public void InitGame()
        {
            if (numberPlayers < 2 | numberPlayers > 4) return;

            // Releasing the old manager first keeps each handler subscribed once, to the current
            // manager only.
            DeInitialize();
            manager = new GameManager(numberPlayers);
            manager.PlayerTurnChanged += new GameManager.PlayerTurnChangedHandler(Manager_PlayerTurnChanged);
            manager.PlayerCardThrown += new GameManager.PlayerCardThrownHandler(Manager_PlayerCardThrown);
            manager.MessageArrived += new GameManager.MessageArrivedHandler(Manager_MessageArrived);
            manager.Initialize();
            // Pile positions depend on the player count, so they are recomputed for every new
            // manager.
            ResizeAreas();
            Invalidate();
        }

        public void StartGame()
        {
            if (manager == null) return;
            if (!manager.IsInitialized) return;
            manager.PlayGame();
            Invalidate();
        }

        public void ParentKeyUp(KeyEventArgs e)
        {
            // Keys are read only while a message is displayed, such as the start prompt.
            if (String.IsNullOrEmpty(displayMessage)) return;

            if (e.KeyCode == Keys.D2 | e.KeyCode == Keys.NumPad2) numberPlayers = 2;
            else if (e.KeyCode == Keys.D3 | e.KeyCode == Keys.NumPad3) numberPlayers = 3;
            else if (e.KeyCode == Keys.D4 | e.KeyCode == Keys.NumPad4) numberPlayers = 4;
            else return;

            // Initialize sets the prompt and startGame, so both are cleared right after it;
            // otherwise the hands would stay hidden behind the prompt.
            Initialize();
            displayMessage = String.Empty;
            startGame = false;
            humanPlayed = false;
            StartGame();
        }
        #endregion

        #region [ Métodos Anulados ]        
        protected override void Dispose(Boolean disposing)
        {
            // Releases the manager and its handlers before the control itself.
            DeInitialize();
            base.Dispose(disposing);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            e.Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
            e.Graphics.CompositingQuality = CompositingQuality.HighQuality;
            e.Graphics.ScaleTransform(0.5F, 0.5F); // Every coordinate in GDI+ must be / 2 (Half size)

            // Piles, hands and the color picker are in doubled units; a card placed at x = 300
            // appears 150 pixels from the left.
            ShowDrawPile(e.Graphics);
            ShowHands(e.Graphics);
            ShowColors(e.Graphics);

            // Text and overlays use control pixels; the winner overlay comes last so its mask
            // darkens everything drawn before it.
            e.Graphics.ResetTransform();
            ShowPlayers(e.Graphics);
            ShowMessage(e.Graphics);
            ShowWinner(e.Graphics);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (manager == null) return;
            if (manager.Players == null) return;

            // Between games a click only matters once there is a winner: it brings back the start
            // prompt.
            if (!manager.IsPlaying)
            {
                if (!manager.IsInitialized) return;
                if (manager.Winner != null) DisplayStartGame();
                Invalidate();
                return;
            }

            //Validar si no es tu turno
            //Debe haber un arreglo de jugadores
            if (manager.Players == null || !(manager.Players.Count > 0)) return;
            if (manager.Human == null) return;
            // CurrentPlayer is zero-based and Position one-based, so it is the human's turn when
            // CurrentPlayer + 1 equals Position.
            if (!(manager.CurrentPlayer + 1 == manager.Human.Position)) return;
            // After this the click point is doubled to meet the half-scale rectangles; a click at
            // (120, 40) is tested as (240, 80).
            if (manager.Human.SelectableCards == null) return;

            //Clicked on colors
            Point upLocation = new Point(e.X * 2, e.Y * 2);

            // In color mode only the four squares react; the clicked index is cast to CardColor in
            // the order ShowColors filled them, and a Wild result is ignored.
            if (colorChoice)
            {
                if (!colorsArea.Any(r => r.Contains(upLocation))) return;
                if (cardChoose == null) return;
                Int32 index = colorsArea.FindIndex(r => r.Contains(upLocation));
                colorChoose = (CardColor)index;
                if (colorChoose == CardColor.Wild) return;
                // Plays the waiting wild card with the chosen color and marks the turn done, which
                // ends WaitPlayer's loop.
                manager.Human.TakeCard(cardChoose, colorChoose);
                humanPlayed = true;
                colorChoice = false;
            }
            //Clicked on draw card
            else if (drawPileArea.Contains(upLocation))
            {
                //Si el mazo de robo esta vacio
                if (!(manager.DrawPile != null && manager.DrawPile.Cards != null) || !(manager.DrawPile.Cards.Count > 0)) return;

                //Si existen cartas seleccionables 
                if (manager.Human.SelectableCards.Count > 0) return;

                //Tomar una carta con probabilidad
                if (manager.Human.DrawProbeCard(manager.CurrentTurn, manager.DrawPile))
                {
                    // When DrawProbeCard returns true, humanPlayed stays false, so the human's
                    // turn continues after the repaint.
                    Invalidate();
                    return;
                }
                // Otherwise the draw ends the human's move.
                humanPlayed = true;
            }
            //Clicked on hand cards
            else if (playerCardsArea.Any(r => r.Contains(upLocation)))
            {
                // A card can only be chosen while at least one is playable.
                if (!(manager.Human.SelectableCards.Count > 0)) return;

                // Cards overlap once gap drops below the 85-unit card width (10 cards give 616 /
                // 10 = 61), and later cards are drawn on top, so the last matching rectangle is
                // the visible card.
                Int32 index = playerCardsArea.FindLastIndex(r => r.Contains(upLocation));
                cardChoose = manager.Human.SelectCard(index);
                if (cardChoose == null) return;

                CardColor cc = cardChoose.Color;
                if (cc == CardColor.Wild)
                {
                    // A wild card is held until a second click on a color square plays it.
                    colorChoice = true;
                    colorChoose = CardColor.Wild;
                    Invalidate();
                    return;
                }
                else
                {
                    manager.Human.TakeCard(cardChoose, cc);
                    humanPlayed = true;
                }
            }
            else return;
            Invalidate();
        }

        #endregion

        #region [ Manager Events ]

        /// <summary>
        /// Any manager message replaces the shown text and also makes ParentKeyUp respond, because
        /// it only reads keys while a message is present.
        /// </summary>
        private void Manager_MessageArrived(String message)
        {
            displayMessage = message;
            Invalidate();
        }
        /// <summary>
        /// Holds the manager's turn event until a click sets humanPlayed, pumping the message queue
        /// about every 17 ms so mouse and paint events still run; returns once the control is
        /// disposing.
        /// </summary>
        private void WaitPlayer()
        {
            while (!humanPlayed)
            {
                if (Disposing || this.IsDisposed) return;
                Thread.Sleep(17); // 60 Hz
                Application.DoEvents();
            }
        }
        /// <summary>
        /// Lets the UI keep running for msecInterval milliseconds; with zero or a negative interval
        /// it loops until the control is disposing or disposed.
        /// </summary>
        private void WaitCPU(Double msecInterval)
        {
            DateTime dt = DateTime.UtcNow;
            while (!Disposing)
            {
                if (Disposing || this.IsDisposed) return;

                if (msecInterval > 0 & DateTime.UtcNow.Subtract(dt).TotalMilliseconds > msecInterval)
                    return;

                Thread.Sleep(17); // 60 Hz
                Application.DoEvents();
            }
        }
        private void Manager_PlayerTurnChanged(Player p)
        {
            if (p == null) return;
            Invalidate();
            if (p is CPUPlayer)
                WaitCPU(1000);// Avoid User Spamming
            else
            {
                // The human is waited for only when SelectableCards exists; humanPlayed is then
                // cleared so the next human turn waits again.
                if (manager != null && manager.Human != null && manager.Human.SelectableCards != null)
                    WaitPlayer(); //Wait until Human Play a Card.
                humanPlayed = false;
            }
            Invalidate();
        }
        private void Manager_PlayerCardThrown() { Invalidate(); }

        #endregion

        #region [ Private ]

        /// <summary>
        /// With startGame set, ShowMessage centers the prompt over the whole control.
        /// </summary>
        private void DisplayStartGame()
        {
            displayMessage = "Please, edit the players number (2, 3, 4)";
            startGame = true;
        }

        private void ResizeAreas()
        {
            // Each player row is 130 units high; the piles are centered on the rows, so with 4
            // players height is 520 and y = 260 - 65 = 195 for a 128-unit card.
            Int32 height = 130 * numberPlayers;
            Int32 space = 3;
            Int32 y = height / 2 - 65;
            drawPileArea = new Rectangle(space, y, 85, 128);
            // The discard pile sits 88 units right of the draw pile: the 85-unit card plus a
            // 3-unit gap.
            discardPileArea = new Rectangle(space + 88, y, 85, 128);
        }

        private void ShowDrawPile(Graphics g)
        {
            if (g == null) return;
            if (manager == null) return;
            if (manager.DrawPile == null || manager.DrawPile.Cards == null) return;
            if (manager.DiscardPile == null) return;

            Int32 countDraw = manager.DrawPile.Cards.Count;
            Int32 countDiscard = manager.DiscardPile.Count;
            List<Card> selectableHand = manager.Human.SelectableCards;
            // Outlines the draw pile on the human's turn when no card is playable, the same case
            // in which OnMouseClick allows a draw.
            if (selectableHand != null && selectableHand.Count == 0 && manager.CurrentPlayer + 1 == manager.Human.Position)
                g.FillRectangle(Brushes.YellowGreen, new Rectangle(drawPileArea.X - 2, drawPileArea.Y - 2, drawPileArea.Width + 4, drawPileArea.Height + 4));

            selectableHand = null;

            if (countDraw == 0)
                using (Image image = ImageManager.GetImageFromBase64(ImageManager.EmptyCard))
                    g.DrawImage(image, drawPileArea);
            else
                using (Image image = ImageManager.GetImageFromBase64(ImageManager.BackCard))
                    g.DrawImage(image, drawPileArea);

            // The discard pile's top card is element 0.
            if (countDiscard == 0)
                using (Image image = ImageManager.GetImageFromBase64(ImageManager.EmptyCard))
                    g.DrawImage(image, discardPileArea);
            else
                using (Image image = ImageManager.GetImageFromBase64(manager.DiscardPile[0].Base64Image))
                    g.DrawImage(image, discardPileArea);

            // A bar under both piles shows the color declared for the current turn; any other
            // value draws no bar.
            if (manager.CurrentTurn.DeclaredColor == CardColor.Blue)
                g.FillRectangle(Brushes.Blue, new Rectangle(drawPileArea.X, drawPileArea.Y +
                    drawPileArea.Height + 3, drawPileArea.X + drawPileArea.Width * 2, 50));
            else if (manager.CurrentTurn.DeclaredColor == CardColor.Red)
                g.FillRectangle(Brushes.Red, new Rectangle(drawPileArea.X, drawPileArea.Y +
                    drawPileArea.Height + 3, drawPileArea.X + drawPileArea.Width * 2, 50));
            else if (manager.CurrentTurn.DeclaredColor == CardColor.Yellow)
                g.FillRectangle(Brushes.Yellow, new Rectangle(drawPileArea.X, drawPileArea.Y +
                    drawPileArea.Height + 3, drawPileArea.X + drawPileArea.Width * 2, 50));
            else if (manager.CurrentTurn.DeclaredColor == CardColor.Green)
                g.FillRectangle(Brushes.Green, new Rectangle(drawPileArea.X, drawPileArea.Y +
                    drawPileArea.Height + 3, drawPileArea.X + drawPileArea.Width * 2, 50));
        }

        private void ShowPlayers(Graphics g)
        {
            if (g == null) return;
            if (startGame) return;
            if (manager == null) return;
            if (!manager.IsInitialized) return;
            if (manager.Players == null) return;

            // Rows step by 65 control pixels, which is the 130-unit hand row after the 0.5 scale,
            // so each name lines up with its hand.
            Int32 y = 12;
            for (Int32 i = 0; i < manager.Players.Count; i++)
            {
                Int32 x = 90;
                Player p = manager.Players[i];
                if (p == null) continue;

                // Red marks the player whose turn it is, green the next one.
                if (manager.CurrentPlayer == i)
                    g.DrawString(p.ToString(), Font, Brushes.Red, x, y);
                else if (manager.NextPlayer == i)
                    g.DrawString(p.ToString(), Font, Brushes.Green, x, y);
                else g.DrawString(p.ToString(), Font, Brushes.Black, x, y);
                if (p.Uno) g.DrawString("\"UNO!\"", Font, Brushes.Red, x, y + 12);
                y += 65;
            }
        }

        private void ShowHands(Graphics g)
        {
            if (g == null) return;
            if (startGame) return;
            if (manager == null) return;
            if (!manager.IsInitialized) return;
            if (manager.Players == null) return;

            // Cleared each paint so it only holds the layout just drawn.
            playerCardsArea.Clear();
            Int32 y = 25;
            for (Int32 i = 0; i < manager.Players.Count; i++)
            {
                Int32 x = 180; //UNO Box
                Player p = manager.Players[i];
                if (p == null) continue;
                //Sort from lowest to highest
                p.SortHand();

                //Alpha Gray
                if (p.Position == manager.CurrentPlayer + 1)
                    using (SolidBrush brush = new SolidBrush(Color.FromArgb(255, 128, 128, 128)))
                        g.FillRectangle(brush, new Rectangle(x, y, 800, 130));
                else if (p.Position == manager.NextPlayer + 1)
                    using (SolidBrush brush = new SolidBrush(Color.FromArgb(255, 192, 192, 192)))
                        g.FillRectangle(brush, new Rectangle(x, y, 800, 130));

                // Cards start 120 units into the row band, after the name area.
                x += 120;
                Int32 cc = p.Hand.Count;
                // Up to 7 cards sit 88 apart; more share 616 units, so 8 cards give 77 and start
                // to overlap.
                Int32 gap = (cc > 7) ? (800 - 88 - 96) / cc : 88;
                // On the human's turn the playable cards get a yellow-green outline, using the
                // same spacing as the cards drawn after it.
                if (p is HumanPlayer && (manager.CurrentPlayer + 1 == manager.Human.Position))
                {
                    List<Card> selectableHand = manager.Human.SelectableCards;
                    Int32 xx = x;//Initial Start Distribution Distance
                    for (Int32 j = 0; j < cc; j++)
                    {
                        if (selectableHand != null && selectableHand.Contains(p.Hand[j]))
                            g.FillRectangle(Brushes.YellowGreen, new Rectangle(xx - 2, y - 2, 89, 132));
                        xx += gap;
                    }
                    selectableHand = null;
                }
                for (Int32 j = 0; j < cc; j++)
                {
                    // Only HumanPlayer cards get rectangles, so a rectangle's index is the hand
                    // index passed to SelectCard.
                    if (p is HumanPlayer) playerCardsArea.Add(new Rectangle(x, y, 85, 128));
                    using (Image image = p.GetCardImage(j, manager.GameOver()))
                        g.DrawImage(image, x, y);
                    x += gap;
                }
                y += 130;
            }
        }

        /// <summary>
        /// Maps the four playable colors to drawing colors; anything else gives Color.Empty.
        /// </summary>
        private Color GetColorByIndex(CardColor c)
        {
            if (c == CardColor.Red)
                return Color.Red;
            else if (c == CardColor.Blue)
                return Color.Blue;
            else if (c == CardColor.Yellow)
                return Color.Yellow;
            else if (c == CardColor.Green)
                return Color.Green;
            else return Color.Empty;
        }

        private void ShowColors(Graphics g)
        {
            if (g == null) return;
            if (startGame) return;
            if (manager == null) return;
            if (!manager.IsInitialized) return;
            if (manager.Players == null) return;
            if (manager.Human == null || manager.Human.Hand == null) return;
            if (!colorChoice) return;

            //Mask but View Your Cards
            Int32 oy = 0;
            // The color squares sit just below the first card row; with a 128-unit card oy = 28 +
            // 128 + 3 = 159.
            if (playerCardsArea != null && playerCardsArea.Count > 0)
                oy = 28 + playerCardsArea[0].Height + 3;
            else oy = 28;

            // Starts from the whole control in doubled units.
            Rectangle regionExclude = new Rectangle(0, 0, this.Width * 2, this.Height * 2);
            using (Region regionMask = new Region(regionExclude))
            {
                if (playerCardsArea != null)
                {
                    for (Int32 i = 0; i < playerCardsArea.Count; i++)
                    {
                        // Exclude only our Cards
                        // el tamaño de Player Cards Area puede ser mas grande que el número de cartas de la mano.
                        if (i >= manager.Human.Hand.Count) break;
                        Rectangle r = playerCardsArea[i];
                        regionMask.Exclude(r);
                    }
                }

                //Paint Mask
                FillMask(g, 164, regionMask);
            }

            // Four squares of width ow, 3 apart; Width 418 gives ow = 100 and ox = 418 - 18 - 200
            // + 3 = 203, so squares start at 203, 306, 409 and 512.
            Int32 ow = (Int32)((this.Width - 18) / 4.0);
            Int32 ox = this.Width - 18 - ow * 2 + 3;//Observe row

            // Filled in CardColor order 0 to 3, which OnMouseClick relies on when it casts the
            // clicked index.
            colorsArea = new List<Rectangle>();
            for (Int32 i = 0; i < 4; i++)
            {
                Rectangle rect = new Rectangle(ox, oy, ow, ow);
                colorsArea.Add(rect);
                using (SolidBrush brush = new SolidBrush(GetColorByIndex((CardColor)i)))
                    g.FillRectangle(brush, rect);
                ox = ox + ow + 3;//Next Element
            }
        }

        /// <summary>
        /// An alpha of 164 out of 255 darkens what lies beneath without hiding it.
        /// </summary>
        private void FillMask(Graphics g, Int32 alpha, Region area)
        {
            if (g == null) return;
            using (SolidBrush brush = new SolidBrush(Color.FromArgb(alpha, Color.Black)))
                g.FillRegion(brush, area);
        }

        private void ShowWinner(Graphics g)
        {
            if (g == null) return;
            if (startGame) return;
            if (manager == null) return;
            if (!manager.IsInitialized) return;
            // Shown only once the manager reports a winner, and drawn over the whole control.
            if (manager.Winner == null) return;

            //Mask
            using (Region regionDraw = new Region(Bounds))
                FillMask(g, 164, regionDraw);

            using (var format = new StringFormat())
            {
                //Align Center
                format.LineAlignment = StringAlignment.Center;
                format.Alignment = StringAlignment.Center;
                //Draw Player Message
                String mcr = Environment.NewLine;
                // One newline per player pushes the winner line above the center and the score
                // below it, both centered in Bounds.
                for (Int32 i = 1; i < manager.Players.Count; i++) mcr += Environment.NewLine;
                g.DrawString(manager.Winner.ToString() + " wins!!" + mcr, Font, Brushes.Red, Bounds, format);
                g.DrawString(mcr + manager.MatchScore(), Font, Brushes.White, Bounds, format);
            }
        }

        private void ShowMessage(Graphics g)
        {
            if (g == null) return;
            if (String.IsNullOrEmpty(displayMessage)) return;
            // Normally a 25-pixel strip at the top; during the start prompt the whole control,
            // centered vertically.
            Rectangle drawBox = new Rectangle(0, 0, Width, 25);
            if (startGame) drawBox = Bounds;

            using (var format = new StringFormat())
            {
                format.Alignment = StringAlignment.Center;
                if (startGame) format.LineAlignment = StringAlignment.Center;
                g.DrawString(displayMessage, Font, Brushes.Black, drawBox, format);
            }
        }
        #endregion
    }

}

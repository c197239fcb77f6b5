/*
 * Hosts a Battleships game inside an existing form. The Battleships class hides the controls of
 * the form's single container and lays a BattleshipsPanel over it. The panel draws both fleets,
 * turns mouse input into shots and runs the computer's reply. A click on the computer's grid goes
 * through RevealPanel to the game object: a hit keeps the turn, and a miss hands control to
 * ComputerShot, which keeps firing while it hits. The fields isEnded and cpuTurn gate input, a
 * right click or any click after the end restarts through Initialize, and each state change ends
 * in Invalidate so OnPaint redraws from the game state.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Battleships
{
    /// <summary>
    /// Entry point that owns the panel it creates and releases it either when the host form closes
    /// or when Dispose is called.
    /// </summary>
    class Battleships : IEasterEgg, IDisposable
    {
        private BattleshipsPanel picEasterEgg = null;

        public event RefreshRequest OnRefreshRequest;

        public string Key
        { get { return key; } }
        private string key = "977";


        public Battleships()
        { }

        /// <summary>
        /// Returns false and leaves the form untouched unless the form holds exactly one control
        /// with a child collection; only after all checks pass are that container's children hidden
        /// and the panel added over them.
        /// </summary>
        public bool Initialize(Form form)
        {
            bool ret_value = false;
            if (form == null) return(ret_value);
            if (form.Controls == null) return (ret_value);
            if (form.Controls.Count != 1) return(ret_value);
            Control group = form.Controls[0] as Control;
            if(group == null) return(ret_value);
            if (group.Controls == null) return (ret_value);
            foreach (Control ctrl in group.Controls) ctrl.Visible = false;
            picEasterEgg = new BattleshipsPanel();
            // picEasterEgg
            picEasterEgg.BackColor = Color.Transparent;
            picEasterEgg.Font = new Font(FontFamily.GenericMonospace, 13f, FontStyle.Bold);
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            // The panel derives its clickable computer grid from its width in OnResize, so this
            // size decides where clicks land.
            picEasterEgg.Size = new Size(group.Width, group.Height);
            picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;


            group.Controls.Add(picEasterEgg);

            // Frees the panel, and with it the cached cell images, together with the form; Dispose
            // below nulls the field so a later call does nothing.
            form.FormClosing += (s, e) =>
            {
                picEasterEgg.Dispose();
            };

            // BattleshipsPanel.Initialize always returns true, so once the checks above pass the
            // method reports success.
            ret_value = picEasterEgg.Initialize();
            return (ret_value);
        }

        public void Dispose()
        {
            if (picEasterEgg == null) return;
            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
    }

    /// <summary>
    /// PictureBox that paints the whole game itself: the human's grid on the left half, the
    /// computer's grid starting at Width/2, and each side's fleet count below its grid.
    /// </summary>
    class BattleshipsPanel : PictureBox
    {
        private Game board = null;
        private Player player = null;
        private Player computer = null;
        private bool isEnded = false;
        /// <summary>
        /// Set while the computer's shots run; ShortWaitMsec pumps messages with DoEvents, so
        /// without this flag a click during the pause would start a player shot in the middle of
        /// the computer's turn.
        /// </summary>
        private bool cpuTurn = false;

        /// <summary>
        /// Cell images keyed by one letter (E, U, M, H, S), built once and disposed with the panel.
        /// </summary>
        private Dictionary<string, Image> panelViews = new Dictionary<string, Image>();

        private string statusMessage = string.Empty;

        private char hoverChar = '\x0';
        /// <summary>
        /// Column and row under the mouse on the computer grid; the start values match no header,
        /// so nothing is highlighted until the mouse moves there.
        /// </summary>
        private int hoverNumber = int.MinValue;

        /// <summary>
        /// Gap before each grid and the size of one cell in pixels; OnPaint and OnResize both build
        /// positions from these two, so a change moves the drawing and the click mapping together.
        /// </summary>
        private int separator = 50;
        private int cellSize = 16;

        /// <summary>
        /// Screen rectangle of the computer's cells without headers, recomputed on resize and used
        /// to filter clicks and hovers.
        /// </summary>
        private RectangleF cpuArea = RectangleF.Empty;

        public BattleshipsPanel()
            : base()
        {
            // Custom painting with double buffering, so the repeated Invalidate calls during the
            // computer's turn redraw the whole panel without flicker.
            this.SetStyle(ControlStyles.UserPaint, true);
            this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            this.SetStyle(ControlStyles.DoubleBuffer, true);


            panelViews.Add("E", Helpers.StringToImage(Helpers.Empty));
            panelViews.Add("U", Helpers.StringToImage(Helpers.Unknown));
            panelViews.Add("M", Helpers.StringToImage(Helpers.Missing));
            panelViews.Add("H", Helpers.StringToImage(Helpers.Hit));
            panelViews.Add("S", Helpers.StringToImage(Helpers.Ship));

            Font = new Font(FontFamily.GenericMonospace, 18f, FontStyle.Bold);

            Initialize();
        }

        /// <summary>
        /// Replaces the game and both players, which drops every ship, shot and previous guess;
        /// used at construction and for restarts from a mouse click.
        /// </summary>
        public bool Initialize()
        {
            board = new Game();
            player = new HumanPlayer();
            computer = new ComputerPlayer();
            board.Initialize(player, computer);

            statusMessage = "It's your turn!";

            isEnded = false;
            cpuTurn = false;
            Invalidate();
            return (true);
        }

        protected override void Dispose(bool disposing)
        {
            // The cached images belong to this panel and are disposed before the base control.
            foreach (Image img in panelViews.Values)
                img.Dispose();
            base.Dispose(disposing);
        }

        /// <summary>
        /// Draws both grids in one loop: index 0 is the human with ships visible, index 1 the
        /// computer with ships hidden. Each cell sits at (h, v) times cellSize from the grid
        /// origin, counted from 1 so that column 0 and row 0 hold the headers. With Width 600, the
        /// computer's cell A0 lands at (50 + 300 + 16, 16 + 16) = (366, 32).
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            float offsetVertical = cellSize;
            for (int playerIndex = 0; playerIndex < 2; playerIndex++)
            {
                bool isMain = playerIndex == 0;
                Player currentPlayer = isMain ? player : computer;
                float offsetHorizontal = separator + (float)(playerIndex * Width / 2.0);

                for (int h = 1; h <= Board.ValidCharacters.Length; h++)
                {
                    char headerChar = Board.ValidCharacters[h - 1];

                    Color headerColor = ForeColor;
                    // Only the computer grid's headers turn red under the mouse, marking the
                    // targeted column and row.
                    if (!isMain)
                        if (headerChar == hoverChar)
                            headerColor = Color.Red;

                    for (int v = 1; v <= Board.ValidNumbers.Length; v++)
                    {
                        int headerNumber = Board.ValidNumbers[v - 1];

                        Color rowColor = ForeColor;
                        if (!isMain)
                            if (headerNumber == hoverNumber)
                                rowColor = Color.Red;

                        Cell currentCell = new Cell(headerChar, headerNumber);
                        float left = h * cellSize + offsetHorizontal;
                        float top = v * cellSize + offsetVertical;
                        PointF drawingPoint = new PointF(left, top);

                        // The row number is drawn once per row beside the first column, and the
                        // letter once per column above the first row.
                        if (h == 1)
                            using (var b = new SolidBrush(rowColor))
                                e.Graphics.DrawString(headerNumber.ToString(), Font, b, new PointF(offsetHorizontal, top));
                        if (v == 1)
                            using (var b = new SolidBrush(headerColor))
                                e.Graphics.DrawString(headerChar.ToString(), Font, b, new PointF(left, offsetVertical));

                        // cell - empty

                        Image shotImage = null;
                        ShipState state = currentPlayer.GetShipStatus(currentCell);
                        // No ship here: on the human's grid a computer guess shows as a miss and
                        // anything else as empty; on the computer's grid a guessed cell shows
                        // empty and an unguessed one unknown.
                        if (state == ShipState.None)
                        {
                            if (isMain)
                                shotImage = computer.PreviousGuesses.Contains(currentCell) ? panelViews["M"] : panelViews["E"];
                            else
                                shotImage = player.PreviousGuesses.Contains(currentCell) ? panelViews["E"] : panelViews["U"];
                        }
                        else if (state == ShipState.Exist)
                        {
                            // An intact ship part is shown only on the human's grid; on the
                            // computer's grid it looks like any unguessed cell, so that fleet
                            // stays hidden.
                            if (isMain)
                                shotImage = panelViews["S"];
                            else
                                shotImage = panelViews["U"];
                        }
                        else if (state == ShipState.Hit)
                        {
                            shotImage = panelViews["H"];
                        }

                        // Any other ship state leaves the cell undrawn.
                        if (shotImage != null)
                            e.Graphics.DrawImage(shotImage, drawingPoint);
                    }
                }

                // ships
                float shipTop = cellSize * Board.ValidNumbers.Length + cellSize;
                // The fleet list starts one row below the grid and shifts one cell right so it
                // lines up with column A rather than with the row numbers.
                offsetHorizontal += cellSize;
                using (var stringFormat = new StringFormat())
                    using (var b = new SolidBrush(ForeColor))
                        foreach (var shipInfo in Helpers.Ships)
                        {
                            RectangleF rect = new RectangleF(offsetHorizontal, offsetVertical + shipTop, cellSize * Board.ValidNumbers.Length, cellSize);
                            stringFormat.Alignment = StringAlignment.Near;
                            // Each Helpers.Ships value is parsed as a ShipType name, so every
                            // value must match an enum member or Enum.Parse throws.
                            e.Graphics.DrawString(shipInfo.Value + Ship.ToDisplay((ShipType)Enum.Parse(typeof(ShipType), shipInfo.Value)), Font, b, rect, stringFormat);

                            stringFormat.Alignment = StringAlignment.Far;
                            // Ships of this kind still available to the grid's owner,
                            // right-aligned in the same rectangle as the name.
                            e.Graphics.DrawString(currentPlayer.AvailableShips(shipInfo.Key).ToString(), Font, b, rect, stringFormat);


                            shipTop += cellSize;
                        }
            }
            // Status line centred in a strip one cell high above both grids.
            if (!string.IsNullOrEmpty(statusMessage))
            {
                using (var stringFormat = new StringFormat())
                {
                    stringFormat.Alignment = StringAlignment.Center;
                    stringFormat.LineAlignment = StringAlignment.Center;
                    e.Graphics.DrawString(statusMessage, Font, Brushes.Black, new RectangleF(0, 0, Width, cellSize), stringFormat);
                }
            }
        }

        /// <summary>
        /// Mirrors the computer grid position used in OnPaint. Left is separator plus Width/2 plus
        /// one cell for the row numbers, and top skips the status strip and the header row, so a
        /// click maps to the same cells that are drawn.
        /// </summary>
        protected override void OnResize(EventArgs eventargs)
        {
            base.OnResize(eventargs);

            float cpuLeft = separator + (float)(Width / 2.0) + cellSize;
            float cpuTop = cellSize + cellSize;
            float cpuWidth = cellSize * Board.ValidCharacters.Length;
            float cpuHeight = cellSize * Board.ValidNumbers.Length;
            cpuArea = new RectangleF(cpuLeft, cpuTop, cpuWidth, cpuHeight);
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);

            // Clicks are dropped while the computer plays, because DoEvents in the wait can still
            // deliver them.
            if (cpuTurn) return;

            // A right click restarts at any time, and once the game has ended any click restarts.
            if (e.Button == MouseButtons.Right | isEnded)
            {
                Initialize();
                return;
            }

            if (board == null) return;
            // Clicks outside the computer's cells, headers included, do nothing.
            if (!cpuArea.Contains(e.Location)) return;
            if (e.Button == MouseButtons.Left) RevealPanel(e.X, e.Y);
            Invalidate();
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (board == null) return;
            if (!cpuArea.Contains(e.Location)) return;
            HoverPanel(e.X, e.Y);
        }

        /// <summary>
        /// Turns a pixel into column and row indexes by integer division from the grid corner. With
        /// the area starting at x = 366, x = 400 gives (400 - 366) / 16 = 2, which is column C.
        /// </summary>
        private void HoverPanel(int x, int y)
        {
            if (isEnded) return;

            if (board == null) return;
            if (computer == null) return;
            if (player == null) return;

            int cellPlacementHorizontal = (int)(x - cpuArea.X) / cellSize;
            if (cellPlacementHorizontal < 0 | cellPlacementHorizontal > Board.ValidCharacters.Length) return;
            int cellPlacementVertical = (int)(y - cpuArea.Y) / cellSize;
            if (cellPlacementVertical < 0 | cellPlacementVertical > Board.ValidNumbers.Length) return;

            hoverChar = Board.ValidCharacters[cellPlacementHorizontal];
            hoverNumber = Board.ValidNumbers[cellPlacementVertical];

            this.Invalidate();
        }

        /// <summary>
        /// Maps the pixel to a cell as HoverPanel does, then fires there, and the game object fills
        /// statusMessage. A hit keeps the turn with the player; a miss passes it to the computer,
        /// whose shots all run before this method returns.
        /// </summary>
        private void RevealPanel(int x, int y)
        {
            if (isEnded) return;

            if (board == null) return;
            if (computer == null) return;
            if (player == null) return;

            int cellPlacementHorizontal = (int)(x - cpuArea.X) / cellSize;
            if (cellPlacementHorizontal < 0 | cellPlacementHorizontal > Board.ValidCharacters.Length) return;
            int cellPlacementVertical = (int)(y - cpuArea.Y) / cellSize;
            if (cellPlacementVertical < 0 | cellPlacementVertical > Board.ValidNumbers.Length) return;

            bool hit = board.PlayerShot(Board.ValidCharacters[cellPlacementHorizontal], Board.ValidNumbers[cellPlacementVertical], out statusMessage);
            if (board.GameOver)
            {
                Finish();
            }
            else if (hit)
            {
                this.Invalidate();
            }
            else
            {
                cpuTurn = true;
                ComputerShot();
            }
        }

        /// <summary>
        /// The computer fires again after every hit, redrawing and pausing half a second each time
        /// so the player can follow; a miss ends the loop, and the final redraw comes from
        /// OnMouseClick.
        /// </summary>
        private void ComputerShot()
        {
            if (isEnded) return;

            if (board == null) return;
            if (computer == null) return;
            if (player == null) return;

            bool hit = false;
            do
            {
                hit = board.ComputerShot(out statusMessage);
                if (hit)
                {
                    Invalidate();
                    ShortWaitMsec(500);
                    if (board.GameOver)
                    {
                        Finish();
                        break;
                    }
                }
            } while (hit);

            // Reached after a miss or after game over, so input is released either way.
            cpuTurn = false;
        }

        /// <summary>
        /// Picks the message by which side has no ships left; isEnded then blocks hovering and
        /// shooting until a click restarts.
        /// </summary>
        private void Finish()
        {
            if (board == null) return;
            if (computer == null) return;
            if (player == null) return;

            if (player.Dead()) statusMessage = "You lose!";
            else if (computer.Dead()) statusMessage = "You win!";

            isEnded = true;
            this.Invalidate();
        }

        /// <summary>
        /// Waits without freezing the window by sleeping a millisecond at a time and pumping
        /// messages, so pending Invalidate calls get painted. Time is counted in OLE Automation
        /// days, so 500 ms is 500 / 86400000 of a day.
        /// </summary>
        private void ShortWaitMsec(double dMsec)
        {
            double dStart = DateTime.UtcNow.ToOADate();
            while (DateTime.UtcNow.ToOADate() - dStart < (dMsec / 86400000.0))
            {                                                                // 1 msec = 1/86400000 OADate
                System.Threading.Thread.Sleep(1);
                Application.DoEvents();
                // A negative difference means the clock went backwards, and the wait ends at once
                // instead of running on.
                if (DateTime.UtcNow.ToOADate() - dStart < 0) return;
            }
        }
    }
}

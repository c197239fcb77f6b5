/*
 * Runs a Battleships game between a HumanPlayer and a ComputerPlayer on a Board. Initialize seeds
 * a Random and hands both players to the board, then callers alternate PlayerShot and
 * ComputerShot. Each shot produces a Cell, the opposing player's CheckForHit reports a miss, hit
 * or sink, and a message is built from the result. After a hit, the defender's Dead check sets
 * GameOver, after which both shot methods return false. Helpers supplies ship names and base64
 * image strings, and HumanPlayer validates coordinates and rejects repeats.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using System.IO;

namespace TelneRel.EasterEgg.Battleships
{
    #region Game Class

    class Game
    {
        /// <summary>
        /// Shared by the board and the computer's shots; it is seeded from the current millisecond,
        /// so there are at most 1000 seeds.
        /// </summary>
        Random rnd = null;

        Board board;
        HumanPlayer player = null;
        ComputerPlayer computer = null;

        bool gameOver;
        public bool GameOver
        {
            get { return gameOver; }
        }

        #region Initialize Game

        public void Initialize(Player hero, Player cpu)
        {
            rnd = new Random(DateTime.Now.Millisecond);
            gameOver = false;
            board = new Board(rnd);
            // The as casts leave a field null if another Player type is passed, and both shot
            // methods then return false.
            player   = hero as HumanPlayer;
            computer = cpu as ComputerPlayer;
            board.Initialize(player, computer);
        }
        #endregion

        #region Player Shot

        /// <summary>
        /// Returns true for a hit or sink, and also for an invalid or repeated cell with a request
        /// for a valid one. Returns false for a miss, after game over, or before Initialize.
        /// </summary>
        public bool PlayerShot(char c, int n, out string message)
        {
            message = string.Empty;
            bool shot = false;

            if (gameOver) return shot;
            if (player == null) return shot;
            if (computer == null) return shot;

            Cell cell = player.Shot(c, n);  // player shot
            // Shot returns Cell.Empty for a coordinate outside the valid ranges or already
            // guessed.
            if (cell.IsEmpty())
            {
                message = "Please, click a valid cell.";
                shot = true;

                return shot;
            }

            // check for hit
            Ship sunkShip = null;
            // For a Hit as well as a Sunk, sunkShip is the ship that was struck; the message stays
            // empty on a miss.
            ShipShot result = computer.CheckForHit(cell, out sunkShip);

            shot = result != ShipShot.Missed;

            if (result == ShipShot.Sunk)
                message = "Your " + cell.ToString() + " has sunk a " + sunkShip.ShipType.ToString();
            else if (result == ShipShot.Hit)
                message = "Your " + cell.ToString() + " has hit a " + sunkShip.ShipType.ToString();

            // Only a hit can end the game, so Dead is checked only then.
            if (shot) gameOver = computer.Dead();
            return shot;
        }
        #endregion

        #region Computer Shoot

        /// <summary>
        /// Returns true only for a hit or sink; an empty cell, a miss or game over returns false.
        /// </summary>
        public bool ComputerShot(out string message)
        {
            message = string.Empty;
            bool shot = false;

            if (gameOver) return shot;
            if (board    == null) return shot;
            if (computer == null) return shot;
            if (player   == null) return shot;

            Cell cell = computer.Shot(rnd); // computer shot
            if (cell.IsEmpty()) return shot;

            Ship sunkShip = null; // check for hit
            ShipShot result = player.CheckForHit(cell, out sunkShip);

            shot = result != ShipShot.Missed;
            // Think is told only about hits and sinks, with the cell and the ship struck.
            if (shot) computer.Think(result, cell, sunkShip);

            if (result == ShipShot.Sunk)
                message = "Computer " + cell.ToString() + " has sunk a " + sunkShip.ShipType.ToString();
            else if (result == ShipShot.Hit)
                message = "Computer " + cell.ToString() + " has hit a " + sunkShip.ShipType.ToString();

            if (shot) gameOver = player.Dead();
            return shot;
        }
        #endregion
    }
    #endregion

    #region Helpers

    static class Helpers
    {
        #region String To Image

        /// <summary>
        /// Decodes the base64 text into bytes and loads the image from a memory stream; invalid
        /// base64 throws FormatException.
        /// </summary>
        public static Image StringToImage(string imageString)
        {
            Image image = null;
            byte[] bytes = Convert.FromBase64String(imageString);
            using (MemoryStream ms = new MemoryStream(bytes))
            {
                image = Image.FromStream(ms);
            }
            return image;
        }
        #endregion

        #region Ships

        /// <summary>
        /// Keys 0–4 give the names of the five ship types.
        /// </summary>
        public static readonly Dictionary<int, string> Ships = new Dictionary<int, string>()
        {
            { 0, "Carrier" }, 
            { 1, "Battleship" }, 
            { 2, "Cruiser" }, 
            { 3, "Submarine" }, 
            { 4, "Destroyer" }
        };
        #endregion

        #region Images

        /// <summary>
        /// Base64 image strings for cell states, turned into images by StringToImage.
        /// </summary>
        public static readonly string Empty = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwwAADsMBx2+oZAAAACJJREFUOE9jaGlqIQmBNBw7fIx4NKqBGDSqgRhEaw2HjwEAD9M3REj367MAAAAASUVORK5CYII=";
        public static readonly string Unknown = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAIAAACQkWg2AAAABGdBTUEAALGPC/xhBQAAAAlwSFlzAAAOwwAADsMBx2+oZAAAAC9JREFUOE9j+E8KOHb4GAkagKpbmlqgGoAcggioelQDQTTCNcA5xCAGklS3NLUAAMMBSkWxrZ5OAAAAAElFTkSuQmCC";

        public static readonly string Missing  = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQBAMAAADt3eJSAAAABGdBTUEAALGPC/xhBQAAADBQTFRFhIKExsPG0ZudyLm80pia/AkJ8S0uy7Cz9h4f/wAAyrCz+woKzaeq/AcH/QQEz5+iHeLtlwAAAAlwSFlzAAAOwgAADsIBFShKgAAAAHdJREFUGNNjgANGZUEgEFZkYAkzBDLMQhjYO5OBApntDIwV0wwFzWYUMjCKdyYDBQQZGAUrpi2bUQhiiHfubBcEMQTPzj0IZghnvkwGM8xm/ABqZGAEagFqBDKAZgA1GjIwA80AakxmYIooBNpVEcTA6A6yXdwRALvBHiGWn3JjAAAAAElFTkSuQmCC";
        public static readonly string Hit      = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQCAMAAAAoLQ9TAAAABGdBTUEAALGPC/xhBQAAADxQTFRFhIKEu7m7t4CDqZqdpaKluH6A8wAAwwAADAAAAAAArZKV1wAA/wAAGAAAFwAA8AAAIgAA9QAA+AAALQAA1IhLtgAAAAlwSFlzAAAOwQAADsEBuJFr7QAAAHNJREFUKFNlz0sSwyAMA1AB5hvSkPT+dy22nFW1Qm8Ge4z/hJjkTYoByKW2zrRaMjCO6dLqPAYgp4v2UzZ0ivVuYPKx7qByWX+hr3veSx8O+//DyQSd9+UuA87nLgV27mobkndKAmLxrlLivjYPv1Vk5PADqLIHdak4U10AAAAASUVORK5CYII=";

        public static readonly string Ship     = "iVBORw0KGgoAAAANSUhEUgAAABAAAAAQBAMAAADt3eJSAAAABGdBTUEAALGPC/xhBQAAAAxQTFRFhIKEu7m7paKlAAAAjjJrJgAAAAlwSFlzAAAOwgAADsIBFShKgAAAABtJREFUGNNjgANGJTBQZGAyBgMjujIgtispAgBAFhQLaG/UigAAAABJRU5ErkJggg==";
        #endregion
    }
    #endregion

    #region HumanPlayer

    class HumanPlayer : Player
    {
        #region Constructor

        public HumanPlayer()
        {
            this.Name = "Player";
        }
        #endregion

        #region Shot

        /// <summary>
        /// c must be in Board.ValidCharacters and n in Board.ValidNumbers; a coordinate already in
        /// previousGuesses also yields Cell.Empty, so each cell is recorded once.
        /// </summary>
        public Cell Shot(char c, int n)
        {
            // check input
            if (!Board.ValidCharacters.Contains(c)) return Cell.Empty;
            if (!Board.ValidNumbers   .Contains(n)) return Cell.Empty;

            // check if coordinate was already used
            if (previousGuesses.Any(x => x.Horizontal == c && x.Vertical == n)) return Cell.Empty;

            Cell cell = new Cell(c, n);
            previousGuesses.Add(cell);
            return cell;
        }
        #endregion

        #region Shot with Console Input

        /// <summary>
        /// Reads console lines until one is exactly two characters whose uppercased letter and
        /// single digit are both valid, e.g. "b3" becomes ('B', 3) if B and 3 are on the board. A
        /// valid but already guessed cell returns Cell.Empty instead of looping. rnd is not used.
        /// </summary>
        public override Cell Shot(Random rnd)
        {
            do
            {
                string shot = Console.ReadLine(); // read input from console
                if (shot.Length == 2)
                {
                    shot = shot.ToUpper();
                    char c; int n;

                    // split it into numbers and charecters
                    if (Char.TryParse(shot[0].ToString(), out c) && int.TryParse(shot[1].ToString(), out n))
                    {
                        if (Board.ValidCharacters.Contains(c) && Board.ValidNumbers.Contains(n))
                        {
                            return Shot(c, n);
                        }
                    }
                }
            }
            while (true);
        }
        #endregion
    }
    #endregion
}

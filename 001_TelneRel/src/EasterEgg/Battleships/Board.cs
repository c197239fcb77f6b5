/*
 * Holds the 10 by 10 grid and places both fleets at random, defines the Cell value type used for
 * every coordinate, and implements the computer's targeting. Board.Initialize creates ships from
 * Helpers.Ships for each side and places each one through PlaceShip. PlaceShip retries random
 * spots until a Try method returns cells clear of that side's earlier ships, keeping a one-cell
 * gap around each ship. ComputerPlayer keeps a list of cells it has not fired at. Shot picks from
 * that list, and Think, fed with each result, records hits to follow and strikes out the cells
 * around a sunk ship.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace TelneRel.EasterEgg.Battleships
{
    class Board
    {
        /// <summary>
        /// Cells indexed by letter position, then number position; the Try methods take their cells
        /// from here.
        /// </summary>
        readonly Cell[,] grid;
        /// <summary>
        /// Each side's ships are checked only against that side's own list, so the two fleets are
        /// placed independently.
        /// </summary>
        readonly IList<Ship> placedPlayerShips;
        readonly IList<Ship> placedComputerShips;
        Random rnd = null;

        public static readonly char[] ValidCharacters = { 'A', 'B', 'C', 'D', 'E', 'F', 'G', 'H', 'I', 'J' };
        /// <summary>
        /// Columns A to J and rows 0 to 9; each number equals its own index, which ComputerPlayer
        /// relies on when it builds cells from an index.
        /// </summary>
        public static readonly int[] ValidNumbers = { 0, 1, 2, 3, 4, 5, 6, 7, 8, 9 };
        public Board(Random r)
        {
            rnd = r;
            grid = new Cell[ValidCharacters.Length, ValidNumbers.Length];
            placedPlayerShips = new List<Ship>();
            placedComputerShips = new List<Ship>();
            for (var i = 0; i < ValidCharacters.Length; i++)
            {
                for (var j = 0; j < ValidNumbers.Length; j++)
                    grid[i, j] = new Cell(ValidCharacters[i], ValidNumbers[j]);
            }
        }
        /// <summary>
        /// Each entry of Helpers.Ships yields one ship per side, except Destroyer, which is placed
        /// three times. The human's fleet is placed first, then the computer's, both from the same
        /// Random.
        /// </summary>
        public void Initialize(Player player, Player computer)
        {
            foreach (var shipInfo in Helpers.Ships)
            {
                ShipType currentType = (ShipType)Enum.Parse(typeof(ShipType), shipInfo.Value);
                PlaceShip(placedPlayerShips, Ship.CreateShip(shipInfo.Key, currentType, player));
                if (currentType == ShipType.Destroyer)
                {
                    PlaceShip(placedPlayerShips, Ship.CreateShip(shipInfo.Key, currentType, player));
                    PlaceShip(placedPlayerShips, Ship.CreateShip(shipInfo.Key, currentType, player));
                }
            }

            foreach (var shipInfo in Helpers.Ships)
            {
                ShipType currentType = (ShipType)Enum.Parse(typeof(ShipType), shipInfo.Value);
                PlaceShip(placedComputerShips, Ship.CreateShip(shipInfo.Key, currentType, computer));
                if (currentType == ShipType.Destroyer)
                {
                    PlaceShip(placedComputerShips, Ship.CreateShip(shipInfo.Key, currentType, computer));
                    PlaceShip(placedComputerShips, Ship.CreateShip(shipInfo.Key, currentType, computer));
                }
            }
        }
        private void PlaceShip(IList<Ship> placedShips, Ship ship)
        {
            while (true)
            {
                // Next's upper bound is exclusive, so direction is one of the first two enum
                // values and the start indexes run from 0 to 8.
                Direction direction = (Direction)rnd.Next(0, 2);

                int randomHorizontal = rnd.Next(0, ValidCharacters.Length - 1);
                int randomVertical = rnd.Next(0, ValidNumbers.Length - 1);

                // A start is tried only if the ship fits, meaning start plus size is at most 10; a
                // size 4 ship can start no later than index 6.
                if (direction == Direction.Horizontal && randomHorizontal + ship.Size <= ValidCharacters.Length)
                    if (ShipPlaced(ship, placedShips, () => TryPlaceShipHorizontally(ship, placedShips, randomVertical, randomHorizontal)))
                        return;

                if (direction == Direction.Vertical && randomVertical + ship.Size <= ValidNumbers.Length)
                    if (ShipPlaced(ship, placedShips, () => TryPlaceShipVertically(ship, placedShips, randomVertical, randomHorizontal)))
                        return;

                // After a failed attempt the loop waits a millisecond and draws a new direction
                // and start; it leaves only once a placement succeeds.
                Thread.Sleep(1);
            }
        }

        /// <summary>
        /// Runs the given placement attempt; on success the ship takes the returned cells and joins
        /// its side's list, and on failure nothing changes.
        /// </summary>
        private bool ShipPlaced(Ship ship, IList<Ship> placedShips, Func<IList<Cell>> shipPlacingAction)
        {
            IList<Cell> shipPlacement = shipPlacingAction();
            if (shipPlacement != null)
            {
                ship.SetPlace(shipPlacement);
                placedShips.Add(ship);
                return (true);
            }
            else
                return (false);
        }

        /// <summary>
        /// Varies the first grid index, the letter, from one before the start to one past the end
        /// while the second index stays fixed. At each step the whole spot is rejected if a ship of
        /// this side covers that cell or its neighbour on either side, so no two ships touch, even
        /// diagonally. Only cells inside the span are kept: for size 3, start 2 and second index 5,
        /// the result is C5, D5, E5.
        /// </summary>
        private IList<Cell> TryPlaceShipVertically(Ship ship, IList<Ship> placedShips, int randomVertical, int randomHorizontal)
        {
            List<Cell> placings = new List<Cell>();
            for (int i = randomVertical - 1; i < randomVertical + ship.Size + 1; i++)
            {
                // Steps past the grid edge are skipped, so a ship at the border needs no margin on
                // that side.
                if (i < 0 | i >= ValidCharacters.Length) continue;

                var cell = grid[i, randomHorizontal];
                if (placedShips.Any(s => s.Occupies(cell))) return (null);

                if (randomHorizontal > 0)
                    if (placedShips.Any(s => s.Occupies(grid[i, randomHorizontal - 1]))) return (null);

                if (randomHorizontal < ValidNumbers.Length)
                    if (placedShips.Any(s => s.Occupies(grid[i, randomHorizontal + 1]))) return (null);

                if (i >= randomVertical && i < randomVertical + ship.Size)
                    placings.Add(cell);

            }
            return (placings);
        }

        /// <summary>
        /// The same check with the roles swapped: the first index stays fixed and the number varies
        /// over the span plus one cell on each side.
        /// </summary>
        private IList<Cell> TryPlaceShipHorizontally(Ship ship, IList<Ship> placedShips, int randomVertical, int randomHorizontal)
        {
            List<Cell> placings = new List<Cell>();
            for (int i = randomHorizontal - 1; i < randomHorizontal + ship.Size + 1; i++)
            {
                if (i < 0 | i >= ValidNumbers.Length) continue;

                var cell = grid[randomVertical, i];
                if (placedShips.Any(s => s.Occupies(cell))) return (null);

                if (randomVertical > 0)
                    if (placedShips.Any(s => s.Occupies(grid[randomVertical - 1, i]))) return (null);

                if (randomVertical < ValidCharacters.Length)
                    if (placedShips.Any(s => s.Occupies(grid[randomVertical + 1, i]))) return (null);

                if (i >= randomHorizontal && i < randomHorizontal + ship.Size)
                    placings.Add(cell);
            }
            return (placings);
        }
    }

    /// <summary>
    /// Coordinate made of a letter and a number, compared by value, so lists of cells work with
    /// Contains and Remove.
    /// </summary>
    struct Cell
    {
        public Cell(char horizontal, int vertical) : this()
        {
            Horizontal = horizontal;
            Vertical = vertical;
        }
        /// <summary>
        /// Marker for no cell; IsEmpty looks only at the letter, so any cell whose letter is '\0'
        /// counts as empty.
        /// </summary>
        public static readonly Cell Empty = new Cell('\0', 0);

        public char Horizontal { get; private set; }
        public int Vertical { get; private set; }

        public bool IsEmpty()
        {
            return Horizontal == Empty.Horizontal;
        }
        public bool Equals(Cell other)
        {
            return Horizontal == other.Horizontal && Vertical == other.Vertical;
        }
        public override bool Equals(object obj)
        {
            return Equals((Cell)obj);
        }
        public override int GetHashCode()
        {
            unchecked
            {
                // Mixes both parts so that cells in the same column still hash differently.
                return (Horizontal.GetHashCode() * 397) ^ Vertical;
            }
        }

        public static bool operator ==(Cell c1, Cell c2)
        {
            return c1.Horizontal == c2.Horizontal && c1.Vertical == c2.Vertical;
        }
        public static bool operator !=(Cell c1, Cell c2)
        {
            return !(c1 == c2);
        }

        public override string ToString()
        {
            if (IsEmpty()) return "<empty>";

            // Adding a char to a string concatenates, so letter C and number 5 give "C5".
            return Horizontal + Vertical.ToString();
        }
    }

    /// <summary>
    /// Computer opponent that fires only at cells still in UnGuessedCells and, after a hit, probes
    /// around the last hit before going back to random choices.
    /// </summary>
    class ComputerPlayer : Player
    {
        /// <summary>
        /// Hits on the ship currently being chased; emptied when a ship sinks.
        /// </summary>
        List<Cell> previousHitShots = new List<Cell>();

        /// <summary>
        /// Cells not yet chosen, starting with all 100; choosing a cell, or sinking a ship next to
        /// it, removes it.
        /// </summary>
        IList<Cell> UnGuessedCells;

        public ComputerPlayer()
        {
            Name = "Computer";
            UnGuessedCells = new List<Cell>(Board.ValidCharacters.Length * Board.ValidNumbers.Length);
            for (int i = 0; i < Board.ValidCharacters.Length; i++)
                for (int j = 0; j < Board.ValidNumbers.Length; j++)
                    UnGuessedCells.Add(new Cell(Board.ValidCharacters[i], Board.ValidNumbers[j]));
        }

        /// <summary>
        /// Repeats until the chosen cell is not in the inherited list of previous guesses, then
        /// records it there.
        /// </summary>
        public override Cell Shot(Random rnd)
        {
            Cell cell;
            while (true)
            {
                cell = previousHitShots.Count <= 0 ? SelectRandomCell(rnd) : SelectCellNearPreviousChoice(rnd);
                if (!previousGuesses.Contains(cell))
                {
                    previousGuesses.Add(cell);
                    return (cell);
                }
            }
        }
        /// <summary>
        /// Called with each shot's result. A miss or a shot with no ship changes nothing, a hit
        /// extends the chase and a sink ends it. For a sunk ship, every cell in the 3 by 3 block
        /// around each part is struck from the list, because placement keeps ships one cell apart
        /// and none of those cells can hold a ship.
        /// </summary>
        public void Think(ShipShot shot, Cell cell, Ship s)
        {
            if (shot == ShipShot.Missed) return;
            if (s == null) return;

            if (shot == ShipShot.Sunk) previousHitShots = new List<Cell>(); 
            else if (shot == ShipShot.Hit) previousHitShots.Add(cell);

            if (s.IsSunk() && s.PlacedCells != null)
            {
                foreach (var shipPart in s.PlacedCells)
                {
                    int h = Array.IndexOf(Board.ValidCharacters, shipPart.Horizontal);
                    int v = shipPart.Vertical;

                    // A part whose letter is not on the board is skipped.
                    if (h < 0 | v < 0) continue;

                    for (int l = h - 1; l < h + 2; l++)
                    {
                        if (l < 0) continue;
                        // Uses break rather than continue because once past the edge, every
                        // remaining step is out of range too.
                        if (l >= Board.ValidCharacters.Length) break;
                        for (int c = v - 1; c < v + 2; c++)
                        {
                            if (c < 0) continue;
                            if (c >= Board.ValidNumbers.Length) break;

                            Cell currentCell = new Cell(Board.ValidCharacters[l], Board.ValidNumbers[c]);
                            if (!UnGuessedCells.Contains(currentCell)) continue;
                            UnGuessedCells.Remove(currentCell);
                        }
                    }
                }
            }
        }
        
        /// <summary>
        /// Direction comes from the last two hits: the same letter means the ship runs along the
        /// numbers, and the same number means it runs along the letters. The method then probes
        /// lower letter, higher letter, lower number and higher number, skipping probes across the
        /// known direction and stepping over cells already in the chase, and takes the first cell
        /// still unguessed. For hits E4 then E5, the letter probes are skipped, E3 is tried, then
        /// E6.
        /// </summary>
        private Cell SelectCellNearPreviousChoice(Random rnd)
        {
            Cell cell = Cell.Empty;
            int h = Array.IndexOf(Board.ValidCharacters, previousHitShots[previousHitShots.Count - 1].Horizontal);
            int v = previousHitShots[previousHitShots.Count - 1].Vertical;

            ComputerDirection direction = ComputerDirection.Undefined;
            if (previousHitShots.Count > 1)
            {
                if (previousHitShots[previousHitShots.Count - 1].Horizontal == previousHitShots[previousHitShots.Count - 2].Horizontal)
                    direction = ComputerDirection.Vertical;
                else if (previousHitShots[previousHitShots.Count - 1].Vertical == previousHitShots[previousHitShots.Count - 2].Vertical)
                    direction = ComputerDirection.Horizontal;
                else
                    direction = ComputerDirection.Undefined;
            }

            if (h > 0 & direction != ComputerDirection.Vertical)
            {
                int i = h;
                do
                {
                    i--;
                    // Running off the grid leaves cell at its earlier value, either Cell.Empty or
                    // a probe that already failed the check below, so the next probe is tried.
                    if (i < 0) break;
                    cell = new Cell(Board.ValidCharacters[i], v);
                } while (previousHitShots.Contains(cell));
                if (UnGuessedCells.Contains(cell))
                {
                    UnGuessedCells.Remove(cell);
                    return (cell);
                }
            }

            if (h < Board.ValidCharacters.Length & direction != ComputerDirection.Vertical)
            {
                int i = h;
                do
                {
                    i++;
                    if (i >= Board.ValidCharacters.Length) break;
                    cell = new Cell(Board.ValidCharacters[i], v);
                } while (previousHitShots.Contains(cell));
                if (UnGuessedCells.Contains(cell))
                {
                    UnGuessedCells.Remove(cell);
                    return (cell);
                }
            }

            if (v > 0 & direction != ComputerDirection.Horizontal)
            {
                int j = v;
                do
                {
                    j--;
                    if (j < 0) break;
                    cell = new Cell(Board.ValidCharacters[h], j);
                } while (previousHitShots.Contains(cell));
                if (UnGuessedCells.Contains(cell))
                {
                    UnGuessedCells.Remove(cell);
                    return (cell);
                }
            }

            if (v < Board.ValidNumbers.Length & direction != ComputerDirection.Horizontal)
            {
                int j = v;
                do
                {
                    j++;
                    if (j >= Board.ValidNumbers.Length) break;
                    cell = new Cell(Board.ValidCharacters[h], j);
                } while (previousHitShots.Contains(cell));
                if (UnGuessedCells.Contains(cell))
                {
                    UnGuessedCells.Remove(cell);
                    return (cell);
                }
            }
            // With no usable neighbour, the choice falls back to a random cell.
            return (SelectRandomCell(rnd));
        }

        /// <summary>
        /// Picks uniformly among the unguessed cells and removes the pick so it is never drawn
        /// again; with none left it returns Cell.Empty.
        /// </summary>
        private Cell SelectRandomCell(Random rnd)
        {
            Cell cell = Cell.Empty;
            if (UnGuessedCells.Count <= 0) return (cell);
            int index = rnd.Next(UnGuessedCells.Count);
            cell = UnGuessedCells[index];

            UnGuessedCells.RemoveAt(index);
            return (cell);
        }
    }
}

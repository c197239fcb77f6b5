/*
 * Holds a 3x3 tic-tac-toe grid as integers (0 empty, 1 X, 2 O). Squares are addressed either by
 * row and column or by a flat position 0–8 read row by row. The board answers what a game search
 * asks: which squares are open, whose piece is where, whether someone has won, and whether the
 * grid is full. MakeMove and UndoMove check the position before changing a cell. Win detection
 * scans every position and tests four directions from it, and HasWinner stores what it finds in
 * haveWinner and WinningPiece. Clone gives an independent grid for trying moves.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace TelneRel.EasterEgg.TicTacToe {
    /// <summary>
    /// GetPieceNumber turns Pieces into cell numbers, and GetPieceAtPosition turns them back.
    /// </summary>
    class Board : ICloneable {
        #region [ Simple Summary ]
        public const int COLUMNS = 3;
        public const int ROWS = 3;
        protected const int WINNING_LENGTH = 3;
        #endregion

        #region [ Enum ]
        public enum Pieces { X, O, Empty }
        #endregion

        #region [ Member Variables ]
        /// <summary>
        /// Indexed [row, column]; position p maps to [p / 3, p % 3], so position 5 is row 1, column
        /// 2.
        /// </summary>
        protected int[,] board;
        /// <summary>
        /// Only HasWinner sets this and haveWinner, and this class never resets haveWinner to
        /// false; Clone copies neither field.
        /// </summary>
        protected Pieces winningPiece;
        public bool haveWinner;

        #endregion

        #region [ Constructor ]

        /// <summary>
        /// Copies cell values one by one into the fresh 3x3 array made by the parameterless
        /// constructor, so the new board shares no storage with gameState.
        /// </summary>
        public Board(int[,] gameState)
            : this() {
            for (int i = 0; i <= gameState.GetUpperBound(0); ++i) {
                for (int j = 0; j <= gameState.GetUpperBound(1); ++j) {
                    board[i, j] = gameState[i, j];
                }
            }
        }

        public Board() {
            board = new int[ROWS, COLUMNS];
        }

        #endregion

        #region [ Property ]

        public Pieces WinningPiece { get { return winningPiece; } set { winningPiece = value; } }

        public Int32 Rows {
            get { return ROWS; }

        }


        public Int32 Columns {
            get { return COLUMNS; }

        }

        #endregion

        #region [ Methods - Public ]
        /// <summary>
        /// Returns true if the position lies on the board and its square is still empty.
        /// </summary>
        /// <param name="position"></param>
        /// <returns></returns>
        public bool IsValidSquare(int position) {
            // Coordinates are checked before IsPositionOpen reads the array, so a position like 9
            // (row 3) returns false instead of indexing past the grid.
            Point location = GetPoint(position);
            if (location.X >= 0 && location.X < ROWS &&
                location.Y >= 0 && location.Y < COLUMNS &&
                IsPositionOpen(location.X, location.Y)) return true;
            return false;
        }

        public bool IsOnBoard(int position) {
            return IsOccupied(position) || IsValidSquare(position);
        }

        public void UndoMove(TicTacToeMove m) {
            if (!IsOnBoard(m.Position))
                throw new InvalidMoveException("Can't undo a move on an invalid square!");

            Point location = GetPoint(m.Position);
            // Sets the cell back to 0 (empty) without checking which piece was there.
            board[location.X, location.Y] = 0;
        }

        public void MakeMove(int position, Pieces piece) {
            // Refuses occupied or off-grid squares, so a placed piece is never overwritten.
            if (!IsValidSquare(position)) throw new InvalidMoveException();

            int pieceValue = GetPieceNumber(piece);
            Point location = GetPoint(position);
            board[location.X, location.Y] = pieceValue;
        }

        /// <summary>
        /// This method returns the open positions on the board. We generate this list every time we need
        /// it instead of storing it because of the way we implement the board as an array of 9 squares.
        /// </summary>
        public int[] OpenPositions {
            get {
                System.Collections.Generic.List<int> openSquares = new System.Collections.Generic.List<int>();

                // Scans positions 0–8 in order, so the result is ascending; with X on 0 and O on 4
                // it returns 1, 2, 3, 5, 6, 7, 8. An empty array means the grid is full.
                for (int i = 0; i < board.Length; ++i) {
                    if (!IsOccupied(i)) {
                        openSquares.Add(i);
                    }
                }

                return openSquares.ToArray();
            }
        }



        public Pieces GetPieceAtPoint(int row, int column) {
            return GetPieceAtPosition(GetPositionFromPoint(new Point(row, column)));
        }

        public Pieces GetPieceAtPosition(int position) {
            // Cell value 1 maps to X and any other nonzero value to O.
            if (!IsOccupied(position)) return Pieces.Empty;

            if (GetBoardPiece(position) == 1)
                return Pieces.X;
            else
                return Pieces.O;
        }

        /// <summary>
        /// Stops at the first position that starts a winning line and records that line's piece;
        /// every call rescans the whole grid.
        /// </summary>
        public bool HasWinner() {
            for (int i = 0; i < board.Length; ++i)
                if (IsWinnerAt(i)) {
                    haveWinner = true;
                    SetWinnerAtPosition(i);
                    return true;
                }
            return false;
        }

        /// <summary>
        /// Checks only the range 0–8, not whether the square is free.
        /// </summary>
        public static bool IsValidPosition(int position) { return position >= 0 && position < (ROWS * COLUMNS); }
        #endregion

        #region [ Method - Private / Protected ]

        private void InitBoard() {
            for (int i = 0; i < board.GetLength(0); ++i) {
                for (int j = 0; j < board.GetLength(1); ++j)
                    board[i, j] = 0; // Setting it all to empty
            }
        }


        /// <summary>
        /// Rows and columns are both 3, so the divisor and the modulus agree; position 7 gives X =
        /// 2, Y = 1.
        /// </summary>
        protected Point GetPoint(int position) {
            Point p = new Point();
            p.X = position / ROWS;
            p.Y = position % COLUMNS;
            return p;
        }

        /// <summary>
        /// Any piece other than O, Empty included, maps to 1.
        /// </summary>
        protected int GetPieceNumber(Pieces p) {
            if (p == Pieces.O)
                return 2;
            else return 1;
        }

        /// <summary>
        /// Inverse of GetPoint: (2, 1) gives 2 * 3 + 1 = 7.
        /// </summary>
        protected int GetPositionFromPoint(Point p) {
            return p.X * Columns + p.Y;
        }

        private void SetWinnerAtPosition(int position) {
            WinningPiece = GetPieceAtPosition(position);
        }

        private int GetBoardPiece(int position) {
            Point p = GetPoint(position);
            return board[p.X, p.Y];
        }

        private bool IsPositionOpen(int row, int col) { return board[row, col] == 0; }

        private bool IsOccupied(int position) {
            Point p = GetPoint(position);
            return IsOccupied(p.X, p.Y);
        }

        private bool IsOccupied(int row, int col) { return !IsPositionOpen(row, col); }

        /// <summary>
        /// Between them these scans cover every line: rows from column 0, columns from row 0, the
        /// down-right diagonal from 0 and the up-right diagonal from 6.
        /// </summary>
        private bool IsWinnerAt(int position) {
            //checks to see if position has a winning move from that position
            //Checks in separate directions
            if (IsWinnerToTheRight(position) ||
                IsWinnerFromTopToBottom(position) ||
                IsWinnerDiagonallyToRightUp(position) ||
                IsWinnerDiagonallyToRightDown(position))
                return true;

            return false;
        }



        private bool IsWinnerDiagonallyToRightUp(int position) {
            if (!IsOccupied(position)) return false;

            Pieces origPiece = GetPieceAtPosition(position);
            Point p = GetPoint(position);
            // Each step moves up one row and right one column; from position 6 (2,0) it visits 4
            // and then 2, and any other start leaves the grid and returns false.
            for (int i = 1; i < COLUMNS; ++i) {
                p.X -= 1;
                p.Y += 1;

                if (!IsPointInBounds(p))
                    return false;

                if (origPiece != GetPieceAtPosition(GetPositionFromPoint(p)))
                    return false;
            }
            return true;
        }


        /// <summary>
        /// Goes through HasWinner, so asking whether the game is over also updates haveWinner and
        /// WinningPiece.
        /// </summary>
        public bool IsGameOver()    { return HaveWinner() || IsDraw(); }
        public bool HaveWinner()    { return HasWinner(); }

        /// <summary>
        /// Empty has no opponent and throws.
        /// </summary>
        public static Pieces GetOponentPiece(Pieces yourPiece) {
            if (yourPiece == Pieces.X)
                return Pieces.O;
            else if (yourPiece == Pieces.O)
                return Pieces.X;
            else
                throw new Exception("Invalid Piece!");
        }

        public bool IsDraw() {
            // A full grid that contains a line counts as a win, not a draw.
            if (HasWinner()) return false;

            for (int i = 0; i < board.Length; ++i) {
                if (!IsOccupied(i)) return false;
            }
            return true;
        }

        private bool IsPointInBounds(Point p) {
            if (p.X >= 0 && p.X < Rows &&
                p.Y >= 0 && p.Y < Columns) return true;
            return false;
        }

        private bool IsWinnerDiagonallyToRightDown(int position) {
            Point vec = GetPoint(position);
            if (!IsOccupied(position)) return false;

            Pieces origPiece = GetPieceAtPosition(position);
            Point p = GetPoint(position);
            // Only position 0 stays on the grid for both steps, visiting 4 and 8.
            for (int i = 1; i < COLUMNS; ++i) {
                p.X += 1;
                p.Y += 1;

                if (!IsPointInBounds(p))
                    return false;

                if (origPiece != GetPieceAtPosition(GetPositionFromPoint(p)))
                    return false;
            }
            return true;
        }

        private bool IsWinnerFromTopToBottom(int position) {
            Point b = GetPoint(position);
            if (!IsOccupied(position)) return false;
            // Only row 0 passes (0 + 3 - 1 = 2 < 3), so each column is checked once from its top
            // cell; position 1 compares 4 and 7.
            if ((b.X + (3) - 1) >= 3) return false;//Is Out of Bounds?

            Pieces origPiece = GetPieceAtPosition(position);
            for (int i = 1; i < 3; ++i) {
                if (origPiece != GetPieceAtPosition(position + 3 * i))
                    return false;
            }
            return true;
        }

        private bool IsWinnerToTheRight(int position) {
            Point a = GetPoint(position);
            if (!IsOccupied(position)) return false;
            // Only column 0 passes, so each row is checked once from its left cell; position 3
            // compares 4 and 5.
            if ((a.Y + (3) - 1) >= 3) return false;//Is Out of Bounds?

            Pieces origPiece = GetPieceAtPosition(position);

            for (int i = 1; i < 3; ++i) {
                if (GetPieceAtPosition(position + i) != origPiece)
                    return false;
            }
            return true;
        }

        // https://stackoverflow.com/questions/26445052/how-to-deep-copy-a-multidimensional-array/26445214#26445214
        public object Clone() {
            // Goes through the copying constructor, so the clone's grid is independent and its win
            // fields start at their defaults.
            Board clone = new Board(this.board);
            return clone;
        }
        #endregion
    }
}

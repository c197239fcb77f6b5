using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TelneRel.EasterEgg.Chess;
using TelneRel.EasterEgg.Sudoku;
using TelneRel.EasterEgg.Tetris;
using TelneRel.EasterEgg.TextAdventure;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    /// <summary>The rules of the About box's games that were missing whole.</summary>
    public class EasterEggPuzzleTests
    {
        [Fact]
        public void TetrisClearsAFullRowAndDropsTheRowsAbove()
        {
            using (TetrisPictureBox tetris = new TetrisPictureBox())
            {
                int bottom = TetrisPictureBox.Rows - 1;
                for (int c = 4; c < TetrisPictureBox.Columns; c++) tetris.Grid[bottom, c] = 3;
                tetris.Grid[bottom - 1, 9] = 5;
                // A flat I piece at the left: dropped, it fills the bottom row's gap.
                tetris.Piece = new[] { new Point(0, 1), new Point(1, 1), new Point(2, 1), new Point(3, 1) };
                tetris.PieceColour = 1;
                tetris.Position = new Point(0, 0);
                tetris.KeyDown(new KeyEventArgs(Keys.Space));

                Assert.Equal(1, tetris.Lines);
                Assert.Equal(100, tetris.Score);
                Assert.Equal(5, tetris.Grid[bottom, 9]);
                Assert.Equal(1, Enumerable.Range(0, TetrisPictureBox.Columns).Count(c => tetris.Grid[bottom, c] != 0));
            }
        }

        [Fact]
        public void SudokuMakesAPuzzleWithOneSolutionThatTheSolverFinds()
        {
            SudokuManager sudoku = new SudokuManager();
            sudoku.GenerateGame();
            int[,] puzzle = (int[,])sudoku.Values.Clone();
            Assert.InRange(puzzle.Cast<int>().Count(v => v != 0), 17, 60);
            Assert.Equal(1, SudokuManager.CountSolutions((int[,])puzzle.Clone(), 2));

            sudoku.SolvePuzzle(SudokuManager.SolveMethods.All);
            int[,] solved = sudoku.Values;
            for (int i = 0; i < 9; i++)
            {
                Assert.Equal(Enumerable.Range(1, 9), Enumerable.Range(0, 9).Select(c => solved[i, c]).OrderBy(v => v));
                Assert.Equal(Enumerable.Range(1, 9), Enumerable.Range(0, 9).Select(r => solved[r, i]).OrderBy(v => v));
                Assert.Equal(Enumerable.Range(1, 9), Enumerable.Range(0, 9).Select(k => solved[i / 3 * 3 + k / 3, i % 3 * 3 + k % 3]).OrderBy(v => v));
            }
            for (int r = 0; r < 9; r++)
                for (int c = 0; c < 9; c++)
                    if (puzzle[r, c] != 0) Assert.Equal(puzzle[r, c], solved[r, c]);

            // A digit that breaks the solution makes the board unsolvable.
            sudoku.GenerateGame();
            int[,] answer = (int[,])sudoku.Values.Clone();
            Assert.True(SudokuManager.Solve(answer));
            Assert.True(sudoku.checkSolvable(SudokuManager.SolveMethods.All));
            int cell = Enumerable.Range(0, 81).First(i => sudoku.Values[i / 9, i % 9] == 0);
            sudoku.Values[cell / 9, cell % 9] = answer[cell / 9, cell % 9] % 9 + 1;
            Assert.False(sudoku.checkSolvable(SudokuManager.SolveMethods.All));
        }

        private class Screen : UIBoard
        {
            public readonly List<string> Log = new List<string>();
            public string Status;
            public void SetBoard(ChessBoard board) { }
            public void SetTurn(Player p) { }
            public void LogMove(string move) { Log.Add(move); }
            public void SetStatus(bool thinking, string message) { Status = message; }
            public void FiresAI() { }
        }

        private static List<PositionT> Click(ChessGame game, string square)
        {
            return game.Select(new PositionT(square[0] - 'a', square[1] - '1'));
        }

        [Fact]
        public void ChessRefusesIllegalMovesAndSeesCheckAndMate()
        {
            Screen screen = new Screen();
            ChessGame game = new ChessGame(screen, 2, true);

            // A pawn goes one or two squares from its first rank; three is refused.
            Assert.Equal(new[] { "f3", "f4" }, Click(game, "f2").Select(p => p.ToString()).OrderBy(s => s));
            Click(game, "f5");
            Assert.Equal(Piece.PAWN, game.Board.Grid[1][5].piece);
            Assert.Equal(Player.WHITE, game.Turn);

            Click(game, "f2"); Click(game, "f3");
            Click(game, "e7"); Click(game, "e5");
            Click(game, "g2"); Click(game, "g4");
            Assert.False(game.detectCheckmate());
            Click(game, "d8"); Click(game, "h4");

            Assert.True(game.detectCheckmate());
            Assert.Equal("Checkmate: Black wins", screen.Status);
            Assert.Equal("d8-h4#\t", screen.Log[screen.Log.Count - 2]);
            Assert.Empty(Click(game, "e1"));

            // In check only a move that meets it is allowed: the bishop may block, a pawn may not
            // move; once it blocks, the pinned bishop keeps to the line of the pin.
            ChessGame check = new ChessGame(screen, 2, true);
            foreach (string square in new[] { "e2", "e4", "e7", "e5", "d2", "d4", "f8", "b4" })
                Click(check, square);
            Assert.Equal("f8-b4+\t", screen.Log.Last());
            Assert.Empty(Click(check, "a2"));
            Assert.Equal(new[] { "d2" }, Click(check, "c1").Select(p => p.ToString()));
            Click(check, "d2");
            Click(check, "a7"); Click(check, "a6");
            Assert.Equal(new[] { "b4", "c3" }, Click(check, "d2").Select(p => p.ToString()).OrderBy(s => s));
        }

        [Fact]
        public void TheAdventureIsWonByPuttingTheTapeOnAir()
        {
            List<string> lines = new List<string>();
            Game game = new Game();
            game.ConsoleWriteLine += (message, colour) => lines.Add(message.Trim());
            game.Start();
            Assert.True(game.IsRunning);

            game.Update("u");
            Assert.StartsWith("You can't go", lines.Last());
            foreach (string command in new[] { "n", "go east", "take key", "take tape", "w", "u" }) game.Update(command);
            game.Update("u");
            Assert.StartsWith("You can't go", lines.Last());
            game.Update("use key");
            game.Update("up");
            Assert.StartsWith("You are in the transmitter room", lines.Last());
            game.Update("use tape");
            Assert.Contains("YOU WIN", lines.Last());
            game.Update("quit");
            Assert.False(game.IsRunning);
        }
    }
}

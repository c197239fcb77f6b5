using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TelneRel.EasterEgg.Battleships;
using TelneRel.EasterEgg.LunarLander;
using TelneRel.EasterEgg.Minesweeper;
using Xunit;
using Game = TelneRel.EasterEgg.LunarLander.Game;
using Panel = TelneRel.EasterEgg.Minesweeper.Panel;

namespace BackEnd.Tests.TelneRel
{
    /// <summary>The rules of the About box's games whose logic was missing.</summary>
    public class EasterEggGameTests
    {
        [Fact]
        public void BattleshipsShotsHitThenSinkEachShipAndTheLastSinkingEndsTheMatch()
        {
            HumanPlayer player = new HumanPlayer();
            ComputerPlayer computer = new ComputerPlayer();
            global::TelneRel.EasterEgg.Battleships.Game match = new global::TelneRel.EasterEgg.Battleships.Game();
            match.Initialize(player, computer);
            Ship[] fleet = computer.ships.ToArray();
            Assert.Equal(7, fleet.Length);
            Assert.Equal(3, computer.AvailableShips(4));

            string message;
            Cell water = Enumerable.Range(0, 100).Select(i => new Cell(Board.ValidCharacters[i / 10], i % 10)).First(c => !fleet.Any(s => s.Occupies(c)));
            Assert.False(match.PlayerShot(water.Horizontal, water.Vertical, out message));
            Assert.Equal(ShipState.None, computer.GetShipStatus(water));

            foreach (Ship ship in fleet)
            {
                Assert.Equal(ship.Size, ship.PlacedCells.Count);
                for (int i = 0; i < ship.Size; i++)
                {
                    Cell cell = ship.PlacedCells[i];
                    Assert.False(match.GameOver);
                    Assert.True(match.PlayerShot(cell.Horizontal, cell.Vertical, out message));
                    Assert.Contains(i == ship.Size - 1 ? "has sunk" : "has hit", message);
                    Assert.Equal(ShipState.Hit, computer.GetShipStatus(cell));
                }
            }
            Assert.True(match.GameOver);
            Assert.True(computer.Dead());
            Assert.False(player.Dead());
            Assert.Equal(0, computer.AvailableShips(4));
        }

        [Fact]
        public void MinesweeperOpensTheFirstAreaSafelyFlagsAndEndsInAWinOrALoss()
        {
            GameBoard board = new GameBoard(10, 8, 12);
            board.FirstMove(5, 4, new Random(7));
            Assert.Equal(12, board.Panels.Count(p => p.IsMine));
            Assert.DoesNotContain(board.Panels, p => p.IsMine && Math.Abs(p.X - 5) <= 1 && Math.Abs(p.Y - 4) <= 1);

            // The first panel has no mine around it, so the reveal opens the area up to the numbers.
            board.RevealPanel(5, 4);
            Assert.All(board.Panels.Where(p => Math.Abs(p.X - 5) <= 1 && Math.Abs(p.Y - 4) <= 1), p => Assert.True(p.IsRevealed));
            Assert.All(board.Panels.Where(p => p.IsRevealed), p => Assert.False(p.IsMine));
            Assert.Contains(board.Panels, p => p.IsRevealed && p.AdjacentMines > 0);
            Assert.All(board.Panels.Where(p => p.IsRevealed && p.AdjacentMines == 0), p => Assert.Equal(0, board.Panels.Count(n => n.IsMine && Math.Abs(n.X - p.X) <= 1 && Math.Abs(n.Y - p.Y) <= 1)));

            // A flagged mine can't be revealed; the flag comes off again.
            Panel mine = board.Panels.First(p => p.IsMine);
            board.FlagPanel(mine.X, mine.Y);
            Assert.True(mine.IsFlagged);
            board.RevealPanel(mine.X, mine.Y);
            Assert.Equal(GameStatus.InProgress, board.Status);
            board.FlagPanel(mine.X, mine.Y);
            Assert.False(mine.IsFlagged);

            foreach (Panel p in board.Panels.Where(p => !p.IsMine).ToList()) board.RevealPanel(p.X, p.Y);
            Assert.Equal(GameStatus.Completed, board.Status);

            GameBoard lost = new GameBoard(10, 8, 12);
            lost.FirstMove(1, 1, new Random(3));
            Panel hidden = lost.Panels.First(p => p.IsMine);
            lost.RevealPanel(hidden.X, hidden.Y);
            Assert.Equal(GameStatus.Failed, lost.Status);
            Assert.All(lost.Panels.Where(p => p.IsMine), p => Assert.True(p.IsRevealed));
        }

        /// <summary>A lander placed above the middle of a landing strip, and that strip's height.</summary>
        private static float OverAStrip(Game game)
        {
            PointF[] p = game.Ground.points.ToArray();
            int i = Enumerable.Range(1, p.Length - 1).First(k => p[k].Y == p[k - 1].Y && p[k].X - p[k - 1].X >= 30 && p[k].X <= Game.ScreenWidth);
            game.Position = new PointF((p[i].X + p[i - 1].X) / 2, 40);
            return p[i].Y;
        }

        [Fact]
        public void TheLanderLandsSlowlyOnAStripAndCrashesWhenItFallsFreely()
        {
            Game soft = new Game();
            float strip = OverAStrip(soft);
            // Fire the engine whenever the descent nears the safe speed.
            for (int tick = 0; tick < 2000 && soft.State == LanderState.Flying; tick++)
            {
                if (soft.VelocityY > Game.SafeSpeed * 0.8) soft.KeyDown(Keys.Up); else soft.KeyUp(Keys.Up);
                soft.Update(TimeSpan.FromMilliseconds(50));
            }
            Assert.Equal(LanderState.Landed, soft.State);
            Assert.True(soft.Fuel < 100);
            Assert.InRange(soft.Position.Y, strip - 12, strip);

            Game hard = new Game();
            OverAStrip(hard);
            for (int tick = 0; tick < 2000 && hard.State == LanderState.Flying; tick++)
                hard.Update(TimeSpan.FromMilliseconds(50));
            Assert.Equal(LanderState.Crashed, hard.State);
            Assert.True(hard.VelocityY > Game.SafeSpeed);
            Assert.NotNull(hard.Draw());
        }
    }
}

using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TelneRel.EasterEgg;
using TelneRel.EasterEgg.RockPaperScissors;
using TelneRel.EasterEgg.Wordle;
using TelneRel.Forms;
using Xunit;

namespace BackEnd.Tests.TelneRel
{
    public class EasterEggTests
    {
        /// <summary>An About box that keys are typed into, as the user types them.</summary>
        private class TypedAbout : AboutForm
        {
            public void Type(Keys key) { OnKeyDown(new KeyEventArgs(key)); }

            /// <summary>Holds Ctrl and Alt, types the digits, lets go.</summary>
            public void TypeCode(string code)
            {
                Type(Keys.ControlKey | Keys.Control);
                Type(Keys.Menu | Keys.Control | Keys.Alt);
                foreach (char digit in code) Type((Keys.D0 + (digit - '0')) | Keys.Control | Keys.Alt);
            }
        }

        [Fact]
        public void ACodeTypedWithCtrlAltInTheAboutBoxStartsItsEgg()
        {
            using (TypedAbout about = new TypedAbout())
            {
                about.Show();
                Control main = about.Controls[0];
                Control[] before = main.Controls.Cast<Control>().ToArray();

                about.TypeCode("222");
                Assert.IsType<global::TelneRel.EasterEgg.TorchLight.TorchLight>(EasterEggSingleton.Instance.CurrentEgg);
                // The egg took over the box: the box's own controls are hidden under the egg's.
                Assert.All(before, c => Assert.False(c.Visible));
                Control torch = Assert.Single(main.Controls.Cast<Control>(), c => c.Visible && !before.Contains(c));

                // A click turns the wheel to zooming; the zoomed copy of the box is drawn.
                MethodInfo mouse(string name) => typeof(Control).GetMethod(name, BindingFlags.Instance | BindingFlags.NonPublic, null, new[] { typeof(MouseEventArgs) }, null);
                mouse("OnMouseClick").Invoke(torch, new object[] { new MouseEventArgs(MouseButtons.Left, 1, 20, 20, 0) });
                mouse("OnMouseWheel").Invoke(torch, new object[] { new MouseEventArgs(MouseButtons.None, 0, 20, 20, 120) });
                using (Bitmap shown = new Bitmap(torch.Width, torch.Height)) torch.DrawToBitmap(shown, new Rectangle(Point.Empty, shown.Size));

                // Without Ctrl and Alt the digits are not a code; a code no egg has chooses none.
                foreach (char digit in "222") about.Type(Keys.D0 + (digit - '0'));
                Assert.NotNull(EasterEggSingleton.Instance.CurrentEgg);
                about.TypeCode("000");
                Assert.Null(EasterEggSingleton.Instance.CurrentEgg);
            }
        }

        [Fact]
        public void WordleColoursAGuessAndSpendsEachLetterOfTheWordOnce()
        {
            using (WordlePictureBox board = new WordlePictureBox { Size = new Size(560, 280) })
            {
                board.CreateControl();
                board.KeyboardPress(new KeyPressEventArgs('1'));
                typeof(WordlePictureBox).GetField("wordToFind", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(board, "APPLE");
                IList tries() => (IList)typeof(WordlePictureBox).GetField("wordTries", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(board);

                // A word that is not in the list is refused and spends no try.
                foreach (char c in "QXZQZ\r") board.KeyboardPress(new KeyPressEventArgs(c));
                Assert.True(tries() == null || tries().Count == 0);
                typeof(WordlePictureBox).GetField("errorMessage", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(board, string.Empty);
                foreach (char c in "\b\b\b\b\bpaper\r") board.KeyboardPress(new KeyPressEventArgs(c));

                // The middle P is in place; the first P takes the word's other P, A and E are
                // misplaced, R is not in the word.
                object guess = Assert.Single(tries().Cast<object>());
                List<Color> colours = (List<Color>)guess.GetType().GetProperty("Colors").GetValue(guess);
                Assert.Equal(new[] { Color.Orange, Color.Orange, Color.Green, Color.Orange, Color.FromArgb(255, 32, 32, 32) }, colours);
            }
        }

        [Fact]
        public void RockPaperScissorsCountsWinsDrawsAndLossesAgainstTheComputersHand()
        {
            string[] weapons = { "scissors", "paper", "rock" };
            RPSGame game = new RPSGame(weapons);
            int wins = 0, draws = 0, losses = 0;
            for (int i = 0; i < 60; i++)
            {
                game.Play("rock");
                if (game.LastAIWeapon == "scissors") wins++;
                else if (game.LastAIWeapon == "rock") draws++;
                else { Assert.Equal("paper", game.LastAIWeapon); losses++; }
            }
            Assert.Equal(new[] { wins, draws, losses }, new[] { game.Wins, game.Draws, game.Losses });
            Assert.True(wins > 0 && draws > 0 && losses > 0);

            game.Restart();
            Assert.Equal(0, game.Wins + game.Draws + game.Losses);
        }
    }
}

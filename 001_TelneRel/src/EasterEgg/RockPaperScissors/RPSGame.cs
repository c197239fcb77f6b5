using System;

namespace TelneRel.EasterEgg.RockPaperScissors
{
    /// <summary>
    /// One game against the computer. The weapons are given in a ring where each beats the next
    /// and the last beats the first ("scissors", "paper", "rock").
    /// </summary>
    internal class RPSGame
    {
        private readonly string[] weapons;
        private readonly Random random = new Random();

        public int Wins { get; private set; }
        public int Draws { get; private set; }
        public int Losses { get; private set; }
        public string LastAIWeapon { get; private set; }

        public RPSGame(string[] weapons)
        {
            this.weapons = weapons;
            Restart();
        }

        public void Restart()
        {
            Wins = Draws = Losses = 0;
            LastAIWeapon = string.Empty;
        }

        /// <summary>The computer picks at random, and the score counts the human's result.</summary>
        public void Play(string weapon)
        {
            int human = Array.IndexOf(weapons, weapon), ai = random.Next(weapons.Length);
            if (human < 0) return;
            LastAIWeapon = weapons[ai];
            if (human == ai) Draws++;
            else if ((human + 1) % weapons.Length == ai) Wins++;
            else Losses++;
        }
    }
}

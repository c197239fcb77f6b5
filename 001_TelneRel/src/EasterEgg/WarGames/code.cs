/*
 * Holds one target character: Check echoes each guess until one matches, then returns the target
 * for every later call and ignores guesses.
 */
namespace TelneRel.EasterEgg.WarGames
{
    internal class Code
    {
        public char Character { get; private set; }
        public bool Solved { get; private set; }

        public Code(char c)
        {
            this.Character = c;
        }

        public char Check(char cToCheck)
        {
            if (this.Solved)
                return this.Character;

            this.Solved = this.Character == cToCheck;
            return cToCheck;
        }
    }
}

using System;

namespace TelneRel.EasterEgg.Puzzle15
{
    /// <summary>
    /// Container class whose object holds the state of a 
    /// game of puzzle 15.
    /// </summary>
    class Puzzle15State : ICloneable
    {
        /// <summary>
        /// Holds the state of the game.
        /// </summary>
        public int[,] State { get; private set; }
        /// <summary>
        /// Default constructor for this item.
        /// </summary>
        /// <param name="state">The board that will 
        /// hold the elements of a game of puzzle15.</param>
        public Puzzle15State(int[,] state)
        {
            // The array is stored by reference, so later changes to it show in this state.
            State = state;
        }
        /// <summary>
        /// Clone-like constructor for this item.
        /// </summary>
        /// <param name="aState">The board being copied.</param>
        public Puzzle15State(Puzzle15State aState)
        {
            int[,] aStateLoc = aState.State;
            int rows = aStateLoc.GetLength(0);
            // The board is assumed square; only the first dimension is read.
            State = new int[rows, rows];
            for (int i = 0; i < rows; i++)
            {
                for (int j = 0; j < rows; j++)
                {
                    State[i, j] = aStateLoc[i, j];
                }
            }
        }
        /// <summary>
        /// If the object passed in is the same gameboard as
        /// this current one.
        /// </summary>
        /// <returns>boolean.</returns>
        public override bool Equals(object obj)
        {
            // A null or a different type counts as not equal.
            if (!(obj is Puzzle15State)) return false;
            Puzzle15State newState = obj as Puzzle15State;
            if (newState == null)
                return false;
            // Boards of different size would overrun the other array, so both states must share
            // one LENGTH.
            for (int i = 0; i < State.GetLength(0); i++)
            {
                for (int j = 0; j < State.GetLength(0); j++)
                {
                    if (State[i, j] != newState.State[i, j])
                        return false;
                }
            }
            newState = null;
            return true;
        }
        /// <summary>
        /// Returns a new copy of this object in whole.
        /// </summary>
        public object Clone()
        {
            return new Puzzle15State(this);
        }
    }
}

/*
 * Search node for the side whose score is maximised. It expands into one MinNode per open square,
 * each holding a cloned board with myPiece placed there and the move that made it. Its score is
 * the evaluator's result for myPiece, and double.MaxValue marks a win. Children are sorted best
 * first by descending Value.
 */
using System.Collections.Generic;
using System.Linq;

namespace TelneRel.EasterEgg.TicTacToe {
    class MaxNode : Node {
        public MaxNode(Board b, Node parent, TicTacToeMove m)
            : base(b, parent, m) {
        }

        protected override void GenerateChildren() {
            int[] openPositions = this.board.OpenPositions;
            foreach (int openPosition in openPositions) {
                Board copy = (Board)board.Clone();
                TicTacToeMove theMove = new TicTacToeMove(openPosition, myPiece);
                copy.MakeMove(openPosition, myPiece);
                children.Add(new MinNode(copy, this, theMove));
            }
        }

        protected override void Evaluate() {
            Value = evaluator.Evaluate(board, myPiece);
        }

        protected override bool IsWinningNode() {
            return Value == double.MaxValue;
        }

        protected override List<Node> SortChildren(List<Node> unsortedChildren) {
            List<Node> sortedChildren = unsortedChildren.OrderByDescending(n => n.Value).ToList();
            return sortedChildren;
        }
    }
}

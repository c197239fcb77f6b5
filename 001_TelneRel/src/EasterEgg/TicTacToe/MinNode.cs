/*
 * Search node for the minimising side. For each open square it clones the board, places myPiece
 * there and wraps the result in a MaxNode child. Unlike MaxNode, it scores the board from the
 * opponent's piece and treats double.MinValue as a win. It sorts children ascending, so the lowest
 * Value comes first.
 */
using System.Collections.Generic;
using System.Linq;

namespace TelneRel.EasterEgg.TicTacToe {
    class MinNode : Node {
        public MinNode(Board b, Node parent, TicTacToeMove m)
            : base(b, parent, m) { }

        protected override void GenerateChildren() {
            //Generate all only for open childrens positions
            int[] openPositions = this.board.OpenPositions;
            foreach (int openPosition in openPositions) {
                Board copy = (Board)board.Clone();
                TicTacToeMove tm = new TicTacToeMove(openPosition, this.myPiece);
                copy.MakeMove(openPosition, this.myPiece);
                MaxNode maxNode = new MaxNode(copy, this, tm);
                children.Add(maxNode);
            }
        }

        protected override bool IsWinningNode() {
            return value == double.MinValue;
        }

        protected override List<Node> SortChildren(List<Node> unsortedChildren) {
            List<Node> sortedChildren = unsortedChildren.OrderBy(n => n.Value).ToList();
            return sortedChildren;
        }

        protected override void Evaluate() {
            // The score is taken from the opposing piece's view, the reverse of MaxNode.Evaluate.
            Value = evaluator.Evaluate(board, Board.GetOponentPiece(myPiece));
        }
    }
}

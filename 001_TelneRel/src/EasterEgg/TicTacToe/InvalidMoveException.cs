/*
 * Exception that Board throws when a move targets a square it cannot use, with or without a
 * message.
 */
using System;

namespace TelneRel.EasterEgg.TicTacToe {
    class InvalidMoveException : Exception {
        public InvalidMoveException()
            : base() {
        }

        public InvalidMoveException(string msg)
            : base(msg) {
        }

    }
}

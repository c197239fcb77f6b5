using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace TelneRel.EasterEgg.Chess
{
    internal enum Piece { NONE, PAWN, KNIGHT, BISHOP, ROOK, QUEEN, KING }

    /// <summary>A square: letter 0-7 is a-h, number 0-7 is ranks 1-8.</summary>
    internal struct PositionT
    {
        public int letter;
        public int number;

        public PositionT(int letter, int number)
        {
            this.letter = letter;
            this.number = number;
        }

        public bool Valid { get { return letter >= 0 && letter < 8 && number >= 0 && number < 8; } }

        public override string ToString() { return (char)('a' + letter) + (number + 1).ToString(); }
    }

    internal struct MoveT
    {
        public PositionT pos1;
        public PositionT pos2;

        public MoveT(PositionT from, PositionT to)
        {
            pos1 = from;
            pos2 = to;
        }
    }

    /// <summary>What the game tells the screen: the board, whose turn it is, the moves, its state, the computer's turn.</summary>
    internal interface UIBoard
    {
        void SetBoard(ChessBoard board);
        void SetTurn(Player p);
        void LogMove(string move);
        void SetStatus(bool thinking, string message);
        void FiresAI();
    }

    /// <summary>
    /// The pieces on the squares, with what the rules need besides: the square a pawn has just
    /// passed over (for en passant) and which kings and rooks have not moved (for castling).
    /// </summary>
    internal class ChessBoard
    {
        public struct Square
        {
            public Piece piece;
            public Player player;
        }

        /// <summary>Indexed [number][letter].</summary>
        public Square[][] Grid;
        public PositionT EnPassant = new PositionT(-1, -1);
        /// <summary>Castling rights: [player][0] the queen's side, [player][1] the king's side.</summary>
        public bool[][] Castle = { new[] { false, false }, new[] { false, false } };

        /// <summary>An empty board.</summary>
        public ChessBoard()
        {
            Grid = new Square[8][];
            for (int i = 0; i < 8; i++) Grid[i] = new Square[8];
        }

        public ChessBoard(ChessBoard other) : this()
        {
            for (int i = 0; i < 8; i++) Array.Copy(other.Grid[i], Grid[i], 8);
            EnPassant = other.EnPassant;
            Castle = new[] { (bool[])other.Castle[0].Clone(), (bool[])other.Castle[1].Clone() };
        }

        /// <summary>The pieces where a game begins.</summary>
        public void SetInitial()
        {
            Piece[] back = { Piece.ROOK, Piece.KNIGHT, Piece.BISHOP, Piece.QUEEN, Piece.KING, Piece.BISHOP, Piece.KNIGHT, Piece.ROOK };
            for (int l = 0; l < 8; l++)
            {
                SetPiece(back[l], Player.WHITE, l, 0);
                SetPiece(Piece.PAWN, Player.WHITE, l, 1);
                SetPiece(Piece.PAWN, Player.BLACK, l, 6);
                SetPiece(back[l], Player.BLACK, l, 7);
            }
            Castle = new[] { new[] { true, true }, new[] { true, true } };
        }

        public void SetPiece(Piece piece, Player player, int letter, int number)
        {
            Grid[number][letter].piece = piece;
            Grid[number][letter].player = player;
        }

        public Square this[PositionT p] { get { return Grid[p.number][p.letter]; } }

        /// <summary>Makes the move: captures, en passant, castling's rook, a pawn on the last rank becomes a queen.</summary>
        public void Move(MoveT m)
        {
            Square moving = this[m.pos1];
            if (moving.piece == Piece.PAWN && LegalMoveSet.isEnPassant(this, m))
                SetPiece(Piece.NONE, Player.BLACK, m.pos2.letter, m.pos1.number);
            if (moving.piece == Piece.KING && Math.Abs(m.pos2.letter - m.pos1.letter) == 2)
            {
                int rookFrom = m.pos2.letter > m.pos1.letter ? 7 : 0, rookTo = m.pos2.letter > m.pos1.letter ? 5 : 3;
                SetPiece(Piece.ROOK, moving.player, rookTo, m.pos1.number);
                SetPiece(Piece.NONE, Player.BLACK, rookFrom, m.pos1.number);
            }
            EnPassant = moving.piece == Piece.PAWN && Math.Abs(m.pos2.number - m.pos1.number) == 2
                ? new PositionT(m.pos1.letter, (m.pos1.number + m.pos2.number) / 2) : new PositionT(-1, -1);
            foreach (PositionT p in new[] { m.pos1, m.pos2 })
            {
                // A king or rook that moves, or a rook taken on its square, ends that castling.
                if (p.letter == 4 && (p.number == 0 || p.number == 7)) Castle[p.number == 0 ? (int)Player.WHITE : (int)Player.BLACK] = new[] { false, false };
                if ((p.letter == 0 || p.letter == 7) && (p.number == 0 || p.number == 7)) Castle[p.number == 0 ? (int)Player.WHITE : (int)Player.BLACK][p.letter == 0 ? 0 : 1] = false;
            }
            bool promotes = moving.piece == Piece.PAWN && (m.pos2.number == 0 || m.pos2.number == 7);
            SetPiece(promotes ? Piece.QUEEN : moving.piece, moving.player, m.pos2.letter, m.pos2.number);
            SetPiece(Piece.NONE, Player.BLACK, m.pos1.letter, m.pos1.number);
        }
    }

    /// <summary>The moves the rules allow.</summary>
    internal static class LegalMoveSet
    {
        private static readonly int[][] KnightSteps = { new[] { 1, 2 }, new[] { 2, 1 }, new[] { 2, -1 }, new[] { 1, -2 }, new[] { -1, -2 }, new[] { -2, -1 }, new[] { -2, 1 }, new[] { -1, 2 } };
        private static readonly int[][] KingSteps = { new[] { 1, 0 }, new[] { 1, 1 }, new[] { 0, 1 }, new[] { -1, 1 }, new[] { -1, 0 }, new[] { -1, -1 }, new[] { 0, -1 }, new[] { 1, -1 } };

        /// <summary>Whether the move is a pawn taking en passant: onto the square the other pawn just passed over.</summary>
        public static bool isEnPassant(ChessBoard b, MoveT m)
        {
            return b[m.pos1].piece == Piece.PAWN && m.pos1.letter != m.pos2.letter
                && m.pos2.letter == b.EnPassant.letter && m.pos2.number == b.EnPassant.number;
        }

        /// <summary>Where the piece on the square may go without leaving its own king in check.</summary>
        public static List<PositionT> GetLegalMoves(ChessBoard b, PositionT from)
        {
            Player p = b[from].player;
            List<PositionT> moves = new List<PositionT>();
            if (b[from].piece == Piece.NONE) return moves;
            foreach (PositionT to in PseudoMoves(b, from))
            {
                ChessBoard after = new ChessBoard(b);
                after.Move(new MoveT(from, to));
                if (!InCheck(after, p)) moves.Add(to);
            }
            return moves;
        }

        public static List<MoveT> AllMoves(ChessBoard b, Player p)
        {
            List<MoveT> moves = new List<MoveT>();
            for (int n = 0; n < 8; n++)
                for (int l = 0; l < 8; l++)
                    if (b.Grid[n][l].piece != Piece.NONE && b.Grid[n][l].player == p)
                        foreach (PositionT to in GetLegalMoves(b, new PositionT(l, n))) moves.Add(new MoveT(new PositionT(l, n), to));
            return moves;
        }

        public static bool InCheck(ChessBoard b, Player p)
        {
            for (int n = 0; n < 8; n++)
                for (int l = 0; l < 8; l++)
                    if (b.Grid[n][l].piece == Piece.KING && b.Grid[n][l].player == p)
                        return Attacked(b, new PositionT(l, n), Other(p));
            return false;
        }

        public static Player Other(Player p) { return p == Player.WHITE ? Player.BLACK : Player.WHITE; }

        /// <summary>Whether a piece of the player attacks the square.</summary>
        public static bool Attacked(ChessBoard b, PositionT sq, Player by)
        {
            int forward = by == Player.WHITE ? 1 : -1;
            foreach (int dl in new[] { -1, 1 })
                if (Is(b, new PositionT(sq.letter + dl, sq.number - forward), by, Piece.PAWN)) return true;
            foreach (int[] s in KnightSteps)
                if (Is(b, new PositionT(sq.letter + s[0], sq.number + s[1]), by, Piece.KNIGHT)) return true;
            foreach (int[] s in KingSteps)
            {
                if (Is(b, new PositionT(sq.letter + s[0], sq.number + s[1]), by, Piece.KING)) return true;
                PositionT p = new PositionT(sq.letter + s[0], sq.number + s[1]);
                while (p.Valid && b[p].piece == Piece.NONE) p = new PositionT(p.letter + s[0], p.number + s[1]);
                bool straight = s[0] == 0 || s[1] == 0;
                if (Is(b, p, by, Piece.QUEEN) || Is(b, p, by, straight ? Piece.ROOK : Piece.BISHOP)) return true;
            }
            return false;
        }

        private static bool Is(ChessBoard b, PositionT p, Player player, Piece piece)
        {
            return p.Valid && b[p].piece == piece && b[p].player == player;
        }

        private static bool FreeOrEnemy(ChessBoard b, PositionT p, Player own)
        {
            return p.Valid && (b[p].piece == Piece.NONE || b[p].player != own);
        }

        private static IEnumerable<PositionT> PseudoMoves(ChessBoard b, PositionT from)
        {
            ChessBoard.Square sq = b[from];
            Player own = sq.player;
            switch (sq.piece)
            {
                case Piece.PAWN:
                    int forward = own == Player.WHITE ? 1 : -1, home = own == Player.WHITE ? 1 : 6;
                    PositionT one = new PositionT(from.letter, from.number + forward);
                    if (one.Valid && b[one].piece == Piece.NONE)
                    {
                        yield return one;
                        PositionT two = new PositionT(from.letter, from.number + 2 * forward);
                        if (from.number == home && b[two].piece == Piece.NONE) yield return two;
                    }
                    foreach (int dl in new[] { -1, 1 })
                    {
                        PositionT take = new PositionT(from.letter + dl, from.number + forward);
                        if (!take.Valid) continue;
                        if ((b[take].piece != Piece.NONE && b[take].player != own) || (take.letter == b.EnPassant.letter && take.number == b.EnPassant.number))
                            yield return take;
                    }
                    break;
                case Piece.KNIGHT:
                    foreach (int[] s in KnightSteps)
                    {
                        PositionT to = new PositionT(from.letter + s[0], from.number + s[1]);
                        if (FreeOrEnemy(b, to, own)) yield return to;
                    }
                    break;
                case Piece.KING:
                    foreach (int[] s in KingSteps)
                    {
                        PositionT to = new PositionT(from.letter + s[0], from.number + s[1]);
                        if (FreeOrEnemy(b, to, own)) yield return to;
                    }
                    // Castling: rights kept, the squares between empty, the king neither in check
                    // nor crossing an attacked square.
                    bool[] rights = b.Castle[(int)own];
                    Player enemy = Other(own);
                    if (from.letter == 4 && !Attacked(b, from, enemy))
                    {
                        if (rights[1] && Empty(b, from.number, 5, 6) && !Attacked(b, new PositionT(5, from.number), enemy))
                            yield return new PositionT(6, from.number);
                        if (rights[0] && Empty(b, from.number, 1, 3) && !Attacked(b, new PositionT(3, from.number), enemy))
                            yield return new PositionT(2, from.number);
                    }
                    break;
                default:
                    foreach (int[] s in KingSteps)
                    {
                        bool straight = s[0] == 0 || s[1] == 0;
                        if (sq.piece == Piece.ROOK && !straight || sq.piece == Piece.BISHOP && straight) continue;
                        PositionT to = new PositionT(from.letter + s[0], from.number + s[1]);
                        while (to.Valid && b[to].piece == Piece.NONE)
                        {
                            yield return to;
                            to = new PositionT(to.letter + s[0], to.number + s[1]);
                        }
                        if (FreeOrEnemy(b, to, own)) yield return to;
                    }
                    break;
            }
        }

        private static bool Empty(ChessBoard b, int number, int fromLetter, int toLetter)
        {
            for (int l = fromLetter; l <= toLetter; l++) if (b.Grid[number][l].piece != Piece.NONE) return false;
            return true;
        }
    }

    /// <summary>
    /// The computer's player: a search DEPTH half-moves deep over the material on the board. STOP
    /// ends a search early, and its move is then not played; RUNNING tells that one is under way.
    /// </summary>
    internal static class AI
    {
        public static volatile bool STOP;
        public static volatile bool RUNNING;
        public static int DEPTH = 1;

        private static readonly int[] Worth = { 0, 100, 320, 330, 500, 900, 0 };
        private const int Mate = 100000;

        /// <summary>The best move for the player, each first move weighed on its own worker; null when it has none.</summary>
        public static MoveT? Best(ChessBoard b, Player p)
        {
            List<MoveT> moves = LegalMoveSet.AllMoves(b, p);
            if (moves.Count == 0) return null;
            int[] scores = new int[moves.Count];
            Parallel.ForEach(moves, (m, i) =>
            {
                ChessBoard after = new ChessBoard(b);
                after.Move(m);
                scores[i] = -Search(after, LegalMoveSet.Other(p), Math.Max(1, DEPTH) - 1, -Mate * 2, Mate * 2);
            });
            int best = scores.Max();
            List<MoveT> top = moves.Where((m, i) => scores[i] == best).ToList();
            return top[new Random().Next(top.Count)];
        }

        private static int Search(ChessBoard b, Player p, int depth, int alpha, int beta)
        {
            if (STOP) return 0;
            if (depth == 0) return Evaluate(b, p);
            List<MoveT> moves = LegalMoveSet.AllMoves(b, p);
            if (moves.Count == 0) return LegalMoveSet.InCheck(b, p) ? -Mate - depth : 0;
            foreach (MoveT m in moves)
            {
                ChessBoard after = new ChessBoard(b);
                after.Move(m);
                alpha = Math.Max(alpha, -Search(after, LegalMoveSet.Other(p), depth - 1, -beta, -alpha));
                if (alpha >= beta) break;
            }
            return alpha;
        }

        /// <summary>Material, and a little for pieces towards the centre, for the player to move.</summary>
        private static int Evaluate(ChessBoard b, Player p)
        {
            int score = 0;
            for (int n = 0; n < 8; n++)
                for (int l = 0; l < 8; l++)
                {
                    ChessBoard.Square s = b.Grid[n][l];
                    if (s.piece == Piece.NONE) continue;
                    int value = Worth[(int)s.piece] + (s.piece == Piece.KING ? 0 : 6 - (int)(Math.Abs(3.5 - l) + Math.Abs(3.5 - n)));
                    score += s.player == p ? value : -value;
                }
            return score;
        }
    }

    /// <summary>The pieces' pictures: each piece's chess sign drawn in its side's colour.</summary>
    internal class Canvas
    {
        public readonly Dictionary<Player, Dictionary<Piece, Image>> Pieces = new Dictionary<Player, Dictionary<Piece, Image>>();

        public Canvas()
        {
            string signs = "\u265F\u265E\u265D\u265C\u265B\u265A";
            foreach (Player player in new[] { Player.WHITE, Player.BLACK })
            {
                Pieces[player] = new Dictionary<Piece, Image>();
                for (Piece piece = Piece.PAWN; piece <= Piece.KING; piece++)
                {
                    Bitmap image = new Bitmap(64, 64);
                    using (Graphics g = Graphics.FromImage(image))
                    using (Font font = new Font(FontFamily.GenericSansSerif, 36f, GraphicsUnit.Pixel))
                    using (StringFormat centre = new StringFormat { Alignment = StringAlignment.Center, LineAlignment = StringAlignment.Center })
                    using (System.Drawing.Drawing2D.GraphicsPath path = new System.Drawing.Drawing2D.GraphicsPath())
                    {
                        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                        path.AddString(signs[(int)piece - 1].ToString(), font.FontFamily, 0, 48f, new RectangleF(0, 0, 64, 64), centre);
                        g.FillPath(player == Player.WHITE ? Brushes.White : Brushes.Black, path);
                        g.DrawPath(player == Player.WHITE ? Pens.Black : Pens.Gray, path);
                    }
                    Pieces[player][piece] = image;
                }
            }
        }
    }

    /// <summary>
    /// A game on the board of the screen: whose turn it is, the square selected, the moves made.
    /// With one player the computer plays black; with none it plays both sides.
    /// </summary>
    internal class ChessGame
    {
        private readonly UIBoard ui;
        private readonly int players;
        private int moveNumber = 1;

        public ChessBoard Board { get; private set; }
        public Player Turn { get; private set; }
        public PositionT Selection { get; private set; }

        public ChessGame(UIBoard ui, int nPlayers, bool setupBoard)
        {
            this.ui = ui;
            players = nPlayers;
            Board = new ChessBoard();
            if (setupBoard) Board.SetInitial();
            Turn = Player.WHITE;
            Selection = new PositionT(-1, -1);
            ui.SetBoard(Board);
        }

        private bool ComputerPlays(Player p)
        {
            return players == 0 || (players == 1 && p == Player.BLACK);
        }

        /// <summary>
        /// A click on a square: a piece of the side to move is selected and its moves come back; a
        /// move of the selected piece is made; anything else clears the selection.
        /// </summary>
        public List<PositionT> Select(PositionT pos)
        {
            List<PositionT> none = new List<PositionT>();
            if (!pos.Valid || ComputerPlays(Turn) || detectCheckmate()) return none;
            if (Selection.Valid && LegalMoveSet.GetLegalMoves(Board, Selection).Contains(pos))
            {
                Play(new MoveT(Selection, pos));
                Selection = new PositionT(-1, -1);
                return none;
            }
            if (Board[pos].piece != Piece.NONE && Board[pos].player == Turn)
            {
                Selection = pos;
                return LegalMoveSet.GetLegalMoves(Board, pos);
            }
            Selection = new PositionT(-1, -1);
            return none;
        }

        /// <summary>The computer's move for the side to move, run on its own thread.</summary>
        public void AISelect()
        {
            AI.STOP = false;
            AI.RUNNING = true;
            ui.SetStatus(true, "Thinking...");
            MoveT? move = AI.Best(new ChessBoard(Board), Turn);
            AI.RUNNING = false;
            if (AI.STOP || move == null) return;
            Play(move.Value);
        }

        public bool detectCheckmate()
        {
            return LegalMoveSet.InCheck(Board, Turn) && LegalMoveSet.AllMoves(Board, Turn).Count == 0;
        }

        private void Play(MoveT m)
        {
            bool white = Turn == Player.WHITE;
            string text = (white ? moveNumber + ". " : string.Empty) + m.pos1 + "-" + m.pos2;
            Board.Move(m);
            if (!white) moveNumber++;
            Turn = LegalMoveSet.Other(Turn);
            ui.SetBoard(Board);
            bool mate = detectCheckmate(), stalemate = !mate && LegalMoveSet.AllMoves(Board, Turn).Count == 0;
            ui.LogMove(text + (mate ? "#" : LegalMoveSet.InCheck(Board, Turn) ? "+" : string.Empty) + (white ? " " : "\t"));
            ui.SetTurn(Turn);
            ui.SetStatus(false, mate ? "Checkmate: " + (white ? "White" : "Black") + " wins" : stalemate ? "Stalemate" : (white ? "Black" : "White") + "'s turn");
            if (mate || stalemate) ui.LogMove(mate ? "Checkmate\t" : "Stalemate\t");
            else if (ComputerPlays(Turn)) ui.FiresAI();
        }
    }
}

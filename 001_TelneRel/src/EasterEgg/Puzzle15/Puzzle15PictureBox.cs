using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using TelneRel.Forms;

namespace TelneRel.EasterEgg.Puzzle15
{
    /// <summary>
    /// Class that is best described as the "board" itself.
    /// </summary>
    class Puzzle15PictureBox : PictureBox
    {
        /// <summary>
        /// Represents the state that we're trying to achieve.
        /// </summary>
        private Puzzle15State goal;
        /// <summary>
        /// If set to true, this board can accept movements and the like.
        /// </summary>
        public bool GameOn { get; set; }
        /// <summary>
        /// Represents the current state of the puzzle.
        /// </summary>
        public Puzzle15State CurrentState { get; set; }
        /// <summary>
        /// List of all of the possible following moves, in lowercase.
        /// </summary>
        private readonly string[] moves = { "up", "left", "right", "down" };
        /// <summary>
        /// The length of a single row.
        /// </summary>
        private int LENGTH = 4;
        /// <summary>
        /// Sets the padding around every Label.
        /// </summary>
        private int MARGIN = 5;
        /// <summary>
        /// Sets the spacing between each Label.
        /// </summary>
        private int PADDING = 2;
        /// <summary>
        /// Width of a Label.
        /// </summary>
        private int W_SIZE = 60;
        /// <summary>
        /// Height of a Lable.
        /// </summary>
        private int H_SIZE = 30;
        /// <summary>
        /// Sets the animation speed of an action.
        /// </summary>
        private int ANIMATION_SPEED = 2;
        /// <summary>
        /// Default constructor for this puzzle.
        /// It'll set up the drawing scheme and set up boolean
        /// values to get the program going.
        /// </summary>
        public Puzzle15PictureBox()
        {
            this.SetStyle(ControlStyles.UserPaint |
                          ControlStyles.AllPaintingInWmPaint |
                          ControlStyles.OptimizedDoubleBuffer, true);
            this.UpdateStyles();
            CurrentState = GoalState();
            goal = GoalState();
            GameOn = false;
        }
        /// <summary>
        /// Responsible for handling the TemplateForm's KepPressedUp event.
        /// </summary>
        public void KeyPressedUp(KeyEventArgs e)
        {
            if (e.KeyData == Keys.Left && GameOn) // Move left
            {
                // The arrow names the way the tile travels, so the blank moves the opposite way; a
                // Left press pulls the tile to the right of the blank into the gap.
                Puzzle15State tmp = MoveBlank(CurrentState, "right");
                // An unchanged state means the blank sits on the edge in that direction, so
                // nothing is animated or committed.
                if (!tmp.Equals(CurrentState))
                {
                    // The blank is read from the old state before CurrentState is replaced, since
                    // the tile to move is the blank's neighbour at that moment.
                    int[] x = FindBlankLocation(CurrentState.State);
                    int tileValue = GetValueAtPosition(x[0], x[1] + 1);
                    UpdatePanels("left", tileValue);
                    // The label is animated first and the state is committed after, so both end
                    // with the tile in the old blank cell.
                    CurrentState = tmp;
                    // Turning GameOn off before the message stops further keys from moving tiles
                    // on a solved board.
                    if (IsGoalState())
                    {
                        GameOn = false;
                        WinScreen();
                    }
                }
            }
            else if (e.KeyData == Keys.Right && GameOn) // Move Right
            {
                // Right arrow pulls the tile to the left of the blank, so the blank moves left.
                Puzzle15State tmp = MoveBlank(CurrentState, "left");
                if (!tmp.Equals(CurrentState))
                {
                    int[] x = FindBlankLocation(CurrentState.State);
                    int tileVal = GetValueAtPosition(x[0], x[1] - 1);
                    UpdatePanels("right", tileVal);
                    CurrentState = tmp;
                    if (IsGoalState())
                    {
                        GameOn = false;
                        WinScreen();
                    }
                }
            }
            else if (e.KeyData == Keys.Up && GameOn) // Move Up
            {
                // Up arrow pulls the tile below the blank, so the blank moves down.
                Puzzle15State tmp = MoveBlank(CurrentState, "down");
                if (!tmp.Equals(CurrentState))
                {
                    int[] x = FindBlankLocation(CurrentState.State);
                    int tileVal = GetValueAtPosition(x[0] + 1, x[1]);
                    UpdatePanels("up", tileVal);
                    CurrentState = tmp;
                    if (IsGoalState())
                    {
                        GameOn = false;
                        WinScreen();
                    }
                }
            }
            else if (e.KeyData == Keys.Down && GameOn) // Move Down
            {
                // Down arrow pulls the tile above the blank, so the blank moves up.
                Puzzle15State tmp = MoveBlank(CurrentState, "up");
                if (!tmp.Equals(CurrentState))
                {
                    int[] x = FindBlankLocation(CurrentState.State);
                    int tileVal = GetValueAtPosition(x[0] - 1, x[1]);
                    UpdatePanels("down", tileVal);
                    CurrentState = tmp;
                    if (IsGoalState())
                    {
                        GameOn = false;
                        WinScreen();
                    }
                }
            }
        }
        /// <summary>
        /// Handles the OnMouseClick event from the
        /// item inherited from.
        /// </summary>
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            ControlMouseClick(e);
        }
        /// <summary>
        /// Handles the OnResize event from the
        /// item inherited from.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // Every resize discards the labels and lays out an ordered board sized to the new
            // bounds; a game in progress is then laid out again from its current state.
            BuildGame();
            if (GameOn)
            {
                RemoveAllControls();
                int padding = MARGIN * (LENGTH - 1) / LENGTH / 2;
                for (int i = 0; i < LENGTH; i++)
                {
                    for (int j = 0; j < LENGTH; j++)
                    {
                        int value = CurrentState.State[i, j];
                        if (value == 0)
                        {
                            continue;
                        }
                        AddControl(value, padding + (W_SIZE + PADDING) * j, padding + (H_SIZE + PADDING) * i);
                    }
                }
            }
        }
        /// <summary>
        /// Handles the OnPaint event from the 
        /// item inherited from.
        /// </summary>
        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);
            GraphicsState s = pe.Graphics.Save();
            pe.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            pe.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
            // The hints are restored at once, so they never reach any drawing after this point.
            pe.Graphics.Restore(s);
            s = null;
        }
        /// <summary>
        /// Handles the destruction of the game.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Labels are unhooked and disposed here before the base class tears down the control.
            RemoveAllControls();
            base.Dispose(disposing);
        }
        /// <summary>
        /// Creates a container with the goal state.
        /// </summary>
        /// <returns>The object that represents the goal state.</returns>
        private Puzzle15State GoalState()
        {
            int[,] containerArr = new int[LENGTH, LENGTH];
            int tmp = 1;
            int length = LENGTH * LENGTH;
            for (int i = 0; i < LENGTH; i++)
            {
                for (int j = 0; j < LENGTH; j++)
                {
                    // The modulo turns the last cell into 0, the blank; for a 4 by 4 board the
                    // values run 1 to 15 and the bottom right cell holds 0.
                    containerArr[i, j] = tmp % length;
                    tmp++;
                }
            }
            return new Puzzle15State(containerArr);
        }
        /// <summary>
        /// Handles the building of the game.
        /// </summary>
        private void BuildGame()
        {
            RemoveAllControls();
            // Cell size fills the control after the gaps between cells; a 250 wide control on 4
            // columns gives (250 - 2 * 3) / 4 = 61.
            W_SIZE = (this.Size.Width - PADDING * (LENGTH - 1)) / LENGTH;
            H_SIZE = (this.Size.Height - PADDING * (LENGTH - 1)) / LENGTH;
            // Integer division keeps this offset small; with MARGIN 5 and LENGTH 4 it is 5 * 3 / 4
            // / 2 = 1.
            int padding = MARGIN * (LENGTH - 1) / LENGTH / 2;
            for (int i = 0; i < LENGTH; i++)
            {
                for (int j = 0; j < LENGTH; j++)
                {
                    // The bottom right cell is the blank and gets no label.
                    if (i == LENGTH - 1 && j == LENGTH - 1)
                    {
                        break;
                    }
                    int value = (i * LENGTH) + j + 1;
                    int locX = padding + (W_SIZE + PADDING) * j;
                    int locY = padding + (H_SIZE + PADDING) * i;
                    AddControl(value, locX, locY);
                }
            }
        }
        /// <summary>
        /// Handles the removing of all controls.
        /// Designed for performance purposes.
        /// </summary>
        private void RemoveAllControls()
        {
            // The loop stops at the first control that is not a Label; Clear then removes the rest
            // without disposing them.
            while (Controls.Count > 0)
            {
                Label tmp = Controls[0] as Label;
                if (tmp == null)
                {
                    break;
                }
                Controls.RemoveAt(0);
                tmp.MouseClick -= Control_MouseClick;
                tmp.Dispose();
                tmp = null;
            }
            Controls.Clear();
        }
        /// <summary>
        /// Handles the creation and addition of a Label Control.
        /// </summary>
        private void AddControl(int value, int locX, int locY)
        {
            Label tmp = new Label();
            tmp.Text = value.ToString();
            // The name equals the tile number so UpdatePanels can find the label with
            // Controls.Find.
            tmp.Name = tmp.Text;
            tmp.BackColor = value % 2 == 0 ? System.Drawing.Color.White : System.Drawing.Color.Red;
            tmp.ForeColor = value % 2 == 0 ? System.Drawing.Color.Black : System.Drawing.Color.White;
            // The font shrinks as the board grows; 100 / 4 gives 25 points and 100 / 10 gives 10.
            tmp.Font = new System.Drawing.Font("Courier", 100 / LENGTH);
            tmp.Size = new System.Drawing.Size(W_SIZE, H_SIZE);
            tmp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            tmp.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            tmp.Location = new System.Drawing.Point(locX, locY);
            // Clicks on a tile are sent to the same handler as clicks on the board, so a tile does
            // not block shuffling or resizing.
            tmp.MouseClick += Control_MouseClick;
            Controls.Add(tmp);
        }
        /// <summary>
        /// Handles the event of the Label being clicked.
        /// </summary>
        private void Control_MouseClick(object sender, MouseEventArgs e)
        {
            ControlMouseClick(e);
        }
        /// <summary>
        /// Handles the Mouse Evenets.
        /// </summary>
        private void ControlMouseClick(MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                NewGame();
            }
            else if (e.Button == MouseButtons.Right)
            {
                int tmp;
                // Any answer that is cancelled, not a number, or outside 2 to 10 leaves the board
                // unchanged.
                InputBoxResult ibr = InputBox.Show("Please input the size\nSize must be between 2 and 10", "Puzzle15", LENGTH.ToString());
                if (ibr.ReturnCode == System.Windows.Forms.DialogResult.OK &&
                    int.TryParse(ibr.Text, out tmp) &&
                    tmp > 1 && tmp <= 10)
                {
                    // BuildGame has to run before NewGame so the cell sizes match the new length
                    // when the shuffled tiles are placed.
                    LENGTH = tmp;
                    BuildGame();
                    NewGame();
                }

            }
        }
        /// <summary>
        /// Handles the determination of whether or not a particular
        /// setup is able to be resolved.
        /// </summary>
        private bool IsSolvable(int[,] state)
        {
            int[] linearState = ToIntArray(state);
            int inversions = Inversions(linearState);
            int blankRow = FindBlankRow(linearState);
            // With an odd width, a board is solvable only when the count of inversions is even.
            if (LENGTH % 2 == 1)
            {
                return inversions % 2 == 0;
            }
            else
            {
                // With an even width, the blank's row counted from the bottom is added in; for
                // example blank in row 3 of 4 with 5 inversions gives 5 + 4 - 3 + 1 = 7, odd, so
                // the board is rejected.
                return (inversions + LENGTH - blankRow + 1) % 2 == 0;
            }
        }
        /// <summary>
        /// Handles the number of inversions that happen
        /// within a 1D list.
        /// </summary>
        /// <returns>The number of inversions</returns>
        private int Inversions(int[] boardState)
        {
            int sum = 0;
            for (int i = 0; i < boardState.Length - 1; i++)
            {
                // The blank is left out of the inversion count on both sides.
                if (boardState[i] == 0)
                {
                    continue;
                }
                int key = boardState[i];
                // Starting at j = i compares a value with itself, which is never greater, so the
                // count is not changed.
                for (int j = i; j < boardState.Length; j++)
                {
                    if (boardState[j] == 0)
                    {
                        continue;
                    }
                    else if (key > boardState[j])
                    {
                        sum++;
                    }
                }
            }
            return sum;
        }
        /// <summary>
        /// Handles the determination of the blankspace
        /// based upon a 1D list.
        /// </summary>
        /// <returns>Blankspaces Row Value</returns>
        private int FindBlankRow(int[] boardState)
        {
            for (int i = 0; i < boardState.Length; i++)
            {
                // The row comes from the flat index; index 13 on a 4 wide board is row 3.
                if (boardState[i] == 0) return i / LENGTH;
            }
            return -1;
        }
        /// <summary>
        /// Determines the location of the blankspace
        /// based upon a 2D list.
        /// </summary>
        /// <returns>An array with the first value being the Row's value
        /// and the second value being the Column's value.</returns>
        private int[] FindBlankLocation(int[,] doubleArray)
        {
            int[] outPut = new int[2];
            int rows = doubleArray.GetLength(0);
            for (int i = 0; i < rows; i++)
            {
                for (int j = 0; j < rows; j++)
                {
                    if (doubleArray[i, j] == 0)
                    {
                        outPut[0] = i;
                        outPut[1] = j;
                        return outPut;
                    }
                }
            }
            // Callers index the result directly, so a board must always contain a 0.
            return null;
        }
        /// <summary>
        /// Gets the value of the game board based
        /// upon the Current State that the game is in.
        /// </summary>
        private int GetValueAtPosition(int row, int column)
        {
            return CurrentState.State[row, column];
        }
        /// <summary>
        /// Uses linearization (flattening a list) to
        /// turn a 2D list into a 1D list.
        /// </summary>
        /// <returns>A 1D list of the 2D list that was passed in.</returns>
        private int[] ToIntArray(int[,] doubleArray)
        {
            int rows = doubleArray.GetLength(0);
            int[] outPut = new int[rows * rows];
            int index = 0;
            for (int i = 0; i < rows; i++)
            {
                for (int j = 0; j < rows; j++)
                {
                    outPut[index] = doubleArray[i, j];
                    index++;
                }
            }
            return outPut;
        }
        /// <summary>
        /// Determines if the current state is in
        /// the goal state.
        /// </summary>
        /// <returns>If the game is done.</returns>
        private bool IsGoalState()
        {
            return goal.Equals(CurrentState);
        }
        /// <summary>
        /// Randomizes the game and displays it.
        /// </summary>
        private void NewGame()
        {
            Random rand = new Random();
            bool triggerEnd;
            int[,] randomBoard = new int[LENGTH, LENGTH];
            do
            {
                // The board is filled five times and only the last fill is kept before the check.
                for (int z = 0; z < 5; z++)
                {
                    ArrayList al = new ArrayList();
                    for (int i = 0; i < LENGTH * LENGTH; i++)
                    {
                        int alInt;
                        do
                        {
                            // Draws repeat until an unused value comes up, so every number from 0
                            // to LENGTH*LENGTH-1 appears exactly once.
                            alInt = rand.Next(LENGTH * LENGTH);
                        } while (al.Contains(alInt));
                        al.Add(alInt);
                        // Cells are filled column by column; the order has no effect because the
                        // values are a random permutation.
                        randomBoard[i % LENGTH, i / LENGTH] = alInt;
                    }
                }

                // Roughly half of all permutations cannot be solved, so the loop shuffles again
                // until the check passes.
                triggerEnd = IsSolvable(randomBoard);
            } while (!triggerEnd);
            CurrentState = new Puzzle15State(randomBoard);
            // The goal is rebuilt since LENGTH may have changed after the last game.
            goal = GoalState();
            GameOn = true;
            RemoveAllControls();
            randomBoard = CurrentState.State;
            int padding = MARGIN * (LENGTH - 1) / LENGTH / 2;
            for (int i = 0; i < LENGTH; i++)
            {
                for (int j = 0; j < LENGTH; j++)
                {
                    int value = randomBoard[i, j];
                    if (value == 0)
                    {
                        continue;
                    }
                    int locX = padding + (W_SIZE + PADDING) * j;
                    int locY = padding + (H_SIZE + PADDING) * i;
                    AddControl(value, locX, locY);
                }
            }
        }
        /// <summary>
        /// Shows the player that he has won!
        /// </summary>
        private void WinScreen()
        {
            TelneRel.Forms.MessageBox.Show("You Win!!!", "Puzzle15", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
        }
        /// <summary>
        /// Handles the animation and updating of a 
        /// actions.
        /// </summary>
        /// <param name="action">The action that was taken</param>
        /// <param name="tileValue">The number on the tile</param>
        private void UpdatePanels(string action, int tileValue)
        {
            // Find returns an empty array if no label has this name, and indexing it then throws.
            Control c = this.Controls.Find(tileValue.ToString(), true)[0];
            switch (action)
            {
                case "left":
                    // One step moves the tile a full cell plus the gap between cells.
                    AnimatePanel(c, new Point(c.Location.X - (W_SIZE + PADDING), c.Location.Y));
                    break;
                case "right":
                    AnimatePanel(c, new Point(c.Location.X + (W_SIZE + PADDING), c.Location.Y));
                    break;
                case "up":
                    AnimatePanel(c, new Point(c.Location.X, c.Location.Y - (H_SIZE + PADDING)));
                    break;
                case "down":
                    AnimatePanel(c, new Point(c.Location.X, c.Location.Y + (H_SIZE + PADDING)));
                    break;
                default:
                    break;
            }
        }
        /// <summary>
        /// The animation itself.
        /// </summary>
        /// <param name="control">The control that is to be moved</param>
        /// <param name="newLocation">The new location it should be in</param>
        private void AnimatePanel(Control control, Point newLocation)
        {
            Point start = control.Location;
            int animationSpeedX;
            if (newLocation.X - start.X > 0)
            {
                animationSpeedX = ANIMATION_SPEED;
            }
            else if (newLocation.X - start.X < 0)
            {
                animationSpeedX = -1 * ANIMATION_SPEED;
            }
            else
            {
                animationSpeedX = 0;
            }
            int animationSpeedY;
            if (newLocation.Y - start.Y > 0)
            {
                animationSpeedY = ANIMATION_SPEED;
            }
            else if (newLocation.Y - start.Y < 0)
            {
                animationSpeedY = -1 * ANIMATION_SPEED;
            }
            else
            {
                animationSpeedY = 0;
            }
            // The loop runs on the UI thread with no delay, so the steps are not painted one by
            // one and input waits until the move ends.
            while ((control.Location.X != newLocation.X) | (control.Location.Y != newLocation.Y))
            {
                int animationOldXRemaining = newLocation.X - control.Location.X;
                if (Math.Abs(animationOldXRemaining) < ANIMATION_SPEED)
                {
                    // The final step is cut to what is left so the tile lands on the target rather
                    // than past it.
                    animationSpeedX = animationOldXRemaining;
                }
                int animationOldYRemaining = newLocation.Y - control.Location.Y;
                if (Math.Abs(animationOldYRemaining) < ANIMATION_SPEED)
                {
                    animationSpeedY = animationOldYRemaining;
                }
                control.Location = new Point(control.Location.X + animationSpeedX, control.Location.Y + animationSpeedY);
            }
        }
        /// <summary>
        /// Handles the movement of the blank tile.
        /// </summary>
        private Puzzle15State MoveBlank(Puzzle15State currentState, string action)
        {
            // The move is applied to a copy, so the state passed in is never changed and callers
            // can compare the two.
            Puzzle15State outPut = new Puzzle15State(currentState);
            if (!moves.Contains(action))
            {
                return outPut;
            }
            int[,] loc = outPut.State;
            // A move that would leave the board returns the copy unchanged.
            if (GetValidMoves(currentState).Contains(action))
            {
                int[] blankLocation = new int[2];
                bool earlyExit = false;
                for (int i = 0; i < LENGTH; i++)
                {
                    for (int j = 0; j < LENGTH; j++)
                    {
                        if (loc[i, j] == 0)
                        {
                            blankLocation[0] = i;
                            blankLocation[1] = j;
                            earlyExit = true;
                            break;
                        }
                    }
                    if (earlyExit)
                    {
                        break;
                    }
                }
                int tmp;
                switch (action)
                {
                    case "up":
                        tmp = loc[blankLocation[0], blankLocation[1]];
                        loc[blankLocation[0], blankLocation[1]] = loc[blankLocation[0] - 1, blankLocation[1]];
                        loc[blankLocation[0] - 1, blankLocation[1]] = tmp;
                        break;
                    case "left":
                        tmp = loc[blankLocation[0], blankLocation[1]];
                        loc[blankLocation[0], blankLocation[1]] = loc[blankLocation[0], blankLocation[1] - 1];
                        loc[blankLocation[0], blankLocation[1] - 1] = tmp;
                        break;
                    case "right":
                        tmp = loc[blankLocation[0], blankLocation[1]];
                        loc[blankLocation[0], blankLocation[1]] = loc[blankLocation[0], blankLocation[1] + 1];
                        loc[blankLocation[0], blankLocation[1] + 1] = tmp;
                        break;
                    case "down":
                        tmp = loc[blankLocation[0], blankLocation[1]];
                        loc[blankLocation[0], blankLocation[1]] = loc[blankLocation[0] + 1, blankLocation[1]];
                        loc[blankLocation[0] + 1, blankLocation[1]] = tmp;
                        break;
                    default:
                        break;
                }
            }
            return outPut;
        }
        /// <summary>
        /// Handles the determination of which moves are
        /// valid based upon the blanks spaces location.
        /// </summary>
        /// <returns>List of all valid moves</returns>
        private ArrayList GetValidMoves(Puzzle15State cs)
        {
            int[,] curState = cs.State;
            ArrayList outPut = new ArrayList();
            bool earlyFormat = false;
            for (int i = 0; i < LENGTH; i++)
            {
                for (int j = 0; j < LENGTH; j++)
                {
                    if (curState[i, j] == 0)
                    {
                        // Moves are added in the same order as the moves array: up, left, right,
                        // down.
                        if (i > 0) outPut.Add(moves[0]);
                        if (j > 0) outPut.Add(moves[1]);
                        if (j < LENGTH - 1) outPut.Add(moves[2]);
                        if (i < LENGTH - 1) outPut.Add(moves[3]);

                        earlyFormat = true;
                        break;
                    }
                }
                if (earlyFormat)
                {
                    break;
                }
            }
            return outPut;
        }
    }
}

using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Timer = System.Windows.Forms.Timer;

namespace TelneRel.EasterEgg.Sudoku
{
    /// <summary>
    /// Egg like an easter egg that displays a littel sudoku game
    /// that can be activated by typing "212"
    /// </summary>
    class Sudoku : IEasterEgg, IDisposable
    {
        private string key = "212";
        /// <summary>
        /// Name of the easter egg so it is wasy editable
        /// </summary>
        public string Key { get { return key; } }
        /// <summary>
        /// PictureBox that generates the sudoku and is present 
        /// during the whole easter egg
        /// </summary>
        SudokuPictureBox picEasterEgg;

        /// <summary>
        /// Raised when the easter egg requests a refresh
        /// </summary>
        public event RefreshRequest OnRefreshRequest;

        /// <summary>
        /// Creates a new sudoku easter egg
        /// </summary>
        public Sudoku()
        {
        }

        /// <summary>
        /// Initializes the Picturebox on the main panel
        /// of the program
        /// </summary>
        /// <param name="form">Reference to MainWindow of the program</param>
        /// <returns>True if successful, false if not</returns>
        public bool Initialize(Form form)
        {
            bool retVal = false;

            // Only a form with exactly one child control is accepted, and that child is taken as
            // the main panel. Any other layout returns false before anything is hidden.
            if (form == null)
                return retVal;
            else if (form.Controls == null)
                return retVal;
            else if (form.Controls.Count != 1)
                return retVal;

            Control mainPanel = form.Controls[0];

            if (mainPanel == null)
                return retVal;
            else if (mainPanel.Controls == null)
                return retVal;

            // Hide all controls of the main panel
            foreach (Control ctrl in mainPanel.Controls)
                ctrl.Visible = false;

            picEasterEgg = new SudokuPictureBox();
            picEasterEgg.BackColor = Color.Transparent;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            // Setting Size raises OnResize, which hands the panel size to the manager. No Dock or
            // Anchor is set, so the box keeps this size if the panel is resized later.
            picEasterEgg.Size = new Size(mainPanel.Width, mainPanel.Height);
            picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;
            mainPanel.Controls.Add(picEasterEgg);
            // KeyPreview lets the form see key presses before its focused child does. The picture
            // box has TabStop off and cannot take focus, so this is the only way keys reach the
            // game.
            form.KeyPreview = true;
            form.KeyDown += new KeyEventHandler((s, e) =>
            {
                if (picEasterEgg != null)
                    picEasterEgg.KeyDown(e);
            });
            retVal = true;

            return retVal;
        }

        /// <summary>
        /// Free ressource on destruction
        /// </summary>
        public void Dispose()
        {
            // Clearing the field makes a second Dispose call a no-op.
            if (picEasterEgg == null)
                return;

            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
    }

    /// <summary>
    /// PictureBox that does all the sudoku work
    /// Generation of the game, drawing of the table,
    /// interaction with user and so on
    /// </summary>
    class SudokuPictureBox : PictureBox
    {
        /// <summary>
        /// Timer to frequently update all of the graphic for animations
        /// </summary>
        private Timer timer;
        /// <summary>
        /// Handles all the game
        /// </summary>
        private SudokuManager manager;
        
        /// <summary>
        /// Initializes the picturebox and the animation timer
        /// and creates the manager
        /// </summary>
        public SudokuPictureBox()
        {
            // The box is invalidated on every key, click and timer tick, so double buffering
            // avoids flicker.
            DoubleBuffered = true;

            manager = new SudokuManager();
            // The first game is generated before the repaint handler is attached, so no Invalidate
            // comes from it. The control paints when it is first shown anyway.
            manager.GenerateGame();
            manager.RequestRepaint += new SudokuManager.SudokuEvent2(Sudoku_RequestRepaint);

            timer = new Timer();
            // 101 ms gives about ten frames per second.
            timer.Interval = 101;
            timer.Tick += new EventHandler((s, a) => UpdateFrame());
        }
        
        /// <summary>
        /// This method hides the inherited KeyDown event. Keys arrive here only through the form's
        /// handler in Sudoku.Initialize.
        /// </summary>
        public void KeyDown(KeyEventArgs e)
        {
            if (manager == null)
                return;

            // Every key goes to KeyPress first, including Escape, Delete and Space. For the
            // top-row digit keys, KeyValue equals the character code, so the cast gives '0' to
            // '9'.
            manager.KeyPress((char)e.KeyValue);

            // Escape deselects
            if (e.KeyValue == 27)
                manager.Deselect();
            // Delete delete the value have been inserted
            else if (e.KeyValue == 46)
                manager.DeleteCurrentSquare();
            // Generate new game with space
            else if (e.KeyCode == Keys.Space)
                manager.GenerateGame();

            Invalidate();
        }
        
        /// <summary>
        /// Indicates that a repaint is needed for example cause
        /// of the picture animation
        /// </summary>
        private void Sudoku_RequestRepaint()
        {
            Invalidate();
        }

        /// <summary>
        /// Invalidate the whole screen for example for animations
        /// </summary>
        private void UpdateFrame()
        {
            if (manager == null)
                return;

            if (!DesignMode)
            {
                Invalidate();
            }
        }

        /// <summary>
        /// Control gets painted this will give the game itself the chance to repaint
        /// </summary>
        /// <param name="pe">Paint event arguments</param>
        protected override void OnPaint(PaintEventArgs pe)
        {
            base.OnPaint(pe);

            if (manager != null)
                manager.Draw(pe.Graphics, 0);
        }

        /// <summary>
        /// Mouse is clicked on the control. In this case the user is probably clicking at the game
        /// </summary>
        /// <param name="e">Mouse eventinformation</param>
        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            
            if (e.Button == MouseButtons.Left)
            {
                if (manager != null)
                    manager.SetLocation(e.Location);
            }
            else if (e.Button == MouseButtons.Right)
            {
                // Solvability is checked only before solving the whole puzzle. A single step is
                // tried without it.
                if (manager != null)
                {
                    // Solve a step or the whole puzzle on right click
                    if (manager.isSelected())
                        manager.SolveStep(SudokuManager.SolveMethods.All);
                    else if (manager.checkSolvable(SudokuManager.SolveMethods.All))
                        manager.SolvePuzzle(SudokuManager.SolveMethods.All);
                }
            }
            // Repaints after any mouse button, not only left and right.
            Invalidate();
        }

        /// <summary>
        /// Called when disposing the image box
        /// </summary>
        /// <param name="disposing">Indicates that we are "really" destroying</param>
        protected override void Dispose(bool disposing)
        {
            // Stop the timer on disposing
            if (timer != null)
            {
                timer.Enabled = false;
                timer.Tick -= new EventHandler((s, a) => UpdateFrame());
                timer.Dispose();
                timer = null;
            }

            if (manager != null)
            {
                // The handler is detached before disposal so the manager keeps no reference to
                // this control.
                manager.RequestRepaint -= new SudokuManager.SudokuEvent2(Sudoku_RequestRepaint);
                manager.Dispose();
                manager = null;
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Called when the control is beeing resized - notifies manager of the change
        /// </summary>
        /// <param name="e">Empty</param>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            if (manager != null)
                manager.Resize(Size);
        }
    }
}

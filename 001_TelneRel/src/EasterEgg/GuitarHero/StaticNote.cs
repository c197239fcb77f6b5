/*
 * One of the five fixed hit targets at the bottom of the playground. It binds its column to a key
 * and tracks whether that key is held. It also lays itself out along the bottom edge, so that
 * falling notes in the same column can be tested against it.
 */
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.GuitarHero
{
    class StaticNote
    {
        #region PROPERTIES
        public Color Color
        {
            get
            {
                if (this.IsPressed)
                    return ControlPaint.Dark(NormalColor);
                return NormalColor;
            }
            set { NormalColor = value; }
        }
        public string Label { get; set; }
        public bool IsPressed { get; set; }
        public Color NormalColor { get; set; }
        public Rectangle Bounds { get; set; }
        #endregion PROPERTIES

        #region FIELDS
        private int column = 0;
        private Keys score;
        #endregion FIELDS

        #region CONSTRUCTORS
        public StaticNote(Color c, int index)
        {
            this.column = index;
            this.NormalColor = c;
            this.Bounds = new Rectangle();
            // SetKeys must run before the label is set. The label shows the key's name, such as
            // "Q".
            SetKeys();
            this.Label = score.ToString();
        }
        #endregion CONSTRUCTORS
        #region METHODS
        public void KeyDown(Keys e)
        {
            // Only an exact match with the forwarded key value counts, so a key pressed with a
            // modifier is ignored.
            if (e == score)
                this.IsPressed = true;
        }

        public void KeyUp(Keys e)
        {
            if (e == score)
                this.IsPressed = false;
        }

        public void Resize(Size sz, int len)
        {
            // For example, with width 600, height 400 and len 80, column 0 gets x 104 and column 4
            // gets x 420, ending at 500 (5W/6). Each note is 26 high at y 372, 2 pixels above the
            // bottom. The (4 − column) term keeps the row inside the 4-pixel rails.
            this.Bounds = new Rectangle(new Point(sz.Width / 6 + len * this.column + (4 - this.column), sz.Height - len / 3 - 2), new Size(len, len / 3));
        }
        #endregion METHODS

        #region PRIVATE METHODS
        /// <summary>
        /// Maps columns 0–4 to Q, W, E, R and T. Any other column leaves the key at its default,
        /// Keys.None.
        /// </summary>
        private void SetKeys()
        {
            //Q W E R T
            if (column == 0)
                this.score = Keys.Q;
            else if (column == 1)
                this.score = Keys.W;
            else if (column == 2)
                this.score = Keys.E;
            else if (column == 3)
                this.score = Keys.R;
            else if (column == 4)
                this.score = Keys.T;

        }
        #endregion PRIVATE METHODS
    }
}

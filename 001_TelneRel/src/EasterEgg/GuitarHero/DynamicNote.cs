/*
 * Models one falling note on the Guitar Hero playground. Resize places the note in its column and
 * records the playground height. Update then moves it down one pixel per call until its tail
 * passes the bottom. Check, called while the matching key is held, records whether the head and
 * the tail touched the fixed note. Score turns those flags into points once the note is over.
 */
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.GuitarHero
{
    class DynamicNote
    {
        #region PROPERTIES
        public Color Color
        {
            get
            {
                // The note is drawn darker when its last Check found it overlapping the fixed
                // note.
                if (pressed)
                    return ControlPaint.Dark(this.colour);
                return this.colour;

            }
            set { this.colour = value; }
        }

        public int Column
        {
            get { return this.column; }
            set { this.column = value; }
        }

        public int Duration
        {
            get { return this.duration; }
            set { this.duration = value; }
        }

        public Rectangle Bounds { get; set; }
        public bool IsOver { get; private set; }

        public int Score
        {
            get
            {
                // Score is settled only once the note is over. While the note falls, the getter
                // returns the stored value, which starts at 0, so a falling note adds nothing to a
                // total.
                if (this.IsOver)
                {
                    if (capture)
                    {
                        if (captureDuration)
                            score = 2;//2 points when it's OK
                        else score = 1;//1 point if the NOTE is OK but not the DURATION
                    }
                    else
                    {
                        score = -1;//or else, it's lost ;)
                    }
                }

                return score;
            }
        }
        #endregion PROPERTIES

        #region FIELDS
        /// <summary>
        /// Playground height in pixels, set by Resize. Until Resize runs it is 0, and Update would
        /// end a note with Duration 0 or 1 on its first call.
        /// </summary>
        private int iMaxHeight = 0;
        private bool pressed;
        private bool capture;
        private bool captureDuration;
        private int score = 0;
        private Color colour;
        private int column;
        private int duration;

        #endregion
        #region CONSTRUCTORS
        public DynamicNote(Color c, int dur, int col)
        {
            this.score = 0;

            this.colour = c;
            this.Duration = dur;
            this.Column = col;
            this.Bounds = new Rectangle();
            this.capture = false;
            this.captureDuration = false;
            this.pressed = false;
        }
        #endregion CONSTRUCTORS

        #region METHODS

        public void Update()
        {
            int y = this.Bounds.Y + 1;
            // The note ends when the top of its tail (Y minus Duration) reaches iMaxHeight. For
            // example, with height 400 and Duration 50 it is marked over on the call where Y + 1
            // reaches 450, so the tail has left the playground too.
            if (!(y - this.Duration < iMaxHeight))// 1 px more if the note is not out of the playground
            {
                y = iMaxHeight + this.Duration;
                this.IsOver = true;
            }
            else
                this.Bounds = new Rectangle(new Point(this.Bounds.X, y), this.Bounds.Size);

        }

        public void Check(Rectangle area)
        {
            if (this.IsOver)
            {
                pressed = false;
                return;
            }
            // Touching the hit area at any point latches capture for good, while pressed is
            // recomputed on every call.
            this.pressed = this.Bounds.IntersectsWith(area);
            if (this.pressed)
            {
                if (!this.capture)
                    this.capture = true;
            }

            if (this.capture)
            {
                if (this.Duration > 0)
                {
                    // Tests the tail end, using the same rectangle moved up by Duration; Y 300 and
                    // Duration 50 test a box at Y 250. The result is overwritten on each call, so
                    // the last check while captured decides the 2-point case.
                    Rectangle rect = new Rectangle(this.Bounds.X, this.Bounds.Y - this.Duration, this.Bounds.Width, this.Bounds.Height);
                    this.captureDuration = rect.IntersectsWith(area);
                }
                else this.captureDuration = true;
            }

        }

        public void Resize(Size sz, int len)
        {
            iMaxHeight = sz.Height;
            // Uses the same X formula as StaticNote.Resize, so the note lines up with its fixed
            // note. Y is kept, so a resize does not move a falling note vertically; the height is
            // len/5.
            this.Bounds = new Rectangle(new Point(sz.Width / 6 + len * this.Column + (4 - this.Column), this.Bounds.Y), new Size(len, (len / 5)));
        }
        #endregion METHODS
    }
}

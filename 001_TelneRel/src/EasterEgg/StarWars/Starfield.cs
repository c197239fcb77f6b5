/*
 * Simulates a field of one-pixel stars drifting sideways, drawn rotated about the center of the
 * output area. Starfield works on a square whose side is the output's diagonal, so the rotated
 * field still covers the whole output. Each update spawns one to three stars at random heights on
 * the left side and moves every star by its speed. Stars that have left the square are dropped.
 * The constructor runs as many updates as the square is wide, so the field starts already
 * populated.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

namespace TelneRel.EasterEgg.StarWars
{
    class Starfield
    {
        private float _scrollDirection;
        private Rectangle _bounds;
        private Rectangle _outputBounds;
        private Color[] _colorPalette;
        private List<StarfieldObject> _objects;

        public float AdditionalAngle { get; set; }
        public float ScrollDirection
        {
            get { return _scrollDirection; }
            set { setScrollDir(value); }
        }

        private PointF _poc;
        private Point _poMoveDir;
        private int _pocLenght;
        private int _lenOfLife;

        /// <summary>
        /// ScrollDirection is the rotation angle, in degrees, that Draw applies.
        /// </summary>
        public Starfield(Color[] ColorPalette, Rectangle Bounds, int UpdateInterval, float ScrollDirection)
        {
            _objects = new List<StarfieldObject>();
            _outputBounds = Bounds;
            _colorPalette = ColorPalette;
            _scrollDirection = ScrollDirection;
            _initStarfield();
        }

        public void Update()
        { updateInvoker(); }

        public void Draw(Graphics dc)
        {
            // AdditionalAngle is added on every Draw, even when dc is null, so a nonzero value
            // spins the field continuously; by default it is 0.
            _scrollDirection += AdditionalAngle;
            if (dc == null) return;
            dc.SmoothingMode = SmoothingMode.AntiAlias;
            //transform
            dc.TranslateTransform(-(_outputBounds.Width / 2), -(_outputBounds.Height / 2));
            dc.RotateTransform(_scrollDirection, MatrixOrder.Append);
            dc.TranslateTransform(_outputBounds.Width / 2, _outputBounds.Height / 2, MatrixOrder.Append);

            foreach (StarfieldObject obj in _objects)
                obj.Draw(dc);

            // ResetTransform wipes any transform the caller had set; StarWarsManager restores its
            // saved graphics state afterwards.
            dc.ResetTransform();
        }

        public void AddObject(StarfieldObject obj)
        { _objects.Add(obj); }

        private void setScrollDir(float scrollDirection)
        {
            _scrollDirection = scrollDirection;
        }

        private void _initStarfield()
        {
            // The square's side is the diagonal. For a 300 by 400 output it is 500, giving bounds
            // (-100, -50, 500, 500) centered on the output.
            int newSide = (int)Math.Sqrt(Math.Pow(_outputBounds.Width, 2) + Math.Pow(_outputBounds.Height, 2));
            _bounds = new Rectangle(-((newSide - _outputBounds.Width) / 2), -((newSide - _outputBounds.Height) / 2), newSide, newSide);

            _pocLenght = _bounds.Height;
            // The creation point has X at the left edge and Y set to -1, which marks the
            // coordinate getRndPoc randomizes. The move direction (1, 0) makes stars drift to the
            // right, and _lenOfLife, equal to the width, is the number of warm-up updates.
            _poc = new Point(_bounds.Left, -1);
            _lenOfLife = _bounds.Width;
            _poMoveDir = new Point(1, 0);

            for (int i = 0; i < _lenOfLife; i++)
            {
                updateInvoker();
            }
            GC.Collect();
        }

        private PointF getRndPoc()
        {
            PointF res = _poc;
            // Random value in [Top, Bottom). It replaces whichever coordinate equals -1, with X
            // checked first.
            float rnd = StarfieldObject.Random.Next(_bounds.Top, _bounds.Bottom);

            if (res.X == -1)
                res.X = rnd;
            else if (res.Y == -1)
                res.Y = rnd;

            return res;
        }

        private Star[] generateStars()
        {
            // One to three stars per update, since Next's upper bound is exclusive.
            Star[] res = new Star[StarfieldObject.Random.Next(1, 4)];

            for (int i=0;i<res.Length;i++)
            {
                // Speed from 0.50 to 3.49 pixels per update on both axes; with direction (1, 0)
                // only X changes.
                float sc = StarfieldObject.Random.Next(50, 350) / 100f;
                res[i] = new Star(_colorPalette, new PointF(sc,sc),
                    getRndPoc());
            }
            return res;
        }

        private void updateInvoker()
        {
            // Adding, moving and removing stars happen as one step under the lock. Removal waits
            // until after the loop so the list is not changed while it is being indexed.
            lock(_objects)
            {
                _objects.AddRange(generateStars());

                List<StarfieldObject> oldObjects = new List<StarfieldObject>();

                for (int i = 0; i < _objects.Count; i++)
                {
                    StarfieldObject obj = _objects[i];
                    obj.Update(_poMoveDir);

                    // RectangleF.Contains excludes the right and bottom edges, so a star is
                    // dropped once its X reaches the square's right side.
                    if (obj.OutOf(_bounds))
                        oldObjects.Add(obj);
                }

                foreach (StarfieldObject obj in oldObjects)
                    _objects.Remove(obj);
            }

            OnUpdated();
        }

        public event StarfieldUpdated Updated;
        protected virtual void OnUpdated()
        {
            if (Updated != null)
            {
                // If the handler's target is a control that needs invoking, the event is raised
                // through Invoke on that control's thread; otherwise it is called directly.
                Control tg = Updated.Target as Control;
                if (tg != null && tg.InvokeRequired)
                    tg.Invoke(Updated, new object[] { this });
                else
                    Updated(this);
            }
        }
    }

    class StarfieldObject
    {
        public PointF Position { get; set; }
        public PointF PointOfCreation { get; private set; }
        public PointF Speed { get; set; }

        public StarfieldObject(PointF speed, PointF poc)
        {
            Speed = speed;
            PointOfCreation = poc;
            Position = poc;
        }

        public virtual void Draw(Graphics dc)
        {
            // Base objects have no drawing of their own; a subclass such as Star must override
            // Draw, or painting throws.
            string str = string.Format("Drawing for {0} is not handled.", GetType().FullName);
            throw new Exception(str);
        }

        public virtual void Update(PointF dir)
        {
            PointF pos = Position;

            // Each direction component is clamped to -1..1, so the speed alone sets how far an
            // object moves per update.
            dir.X = (dir.X > 1) ? 1 : (dir.X < -1)? -1:dir.X;
            dir.Y = (dir.Y > 1) ? 1 : (dir.Y < -1)? -1 : dir.Y;
            pos.X +=  Speed.X*dir.X;
            pos.Y +=  Speed.Y*dir.Y;
            Position = pos;
        }

        public virtual bool OutOf(RectangleF bounds)
        { return !bounds.Contains(Position); }

        /// <summary>
        /// Shared by every object and by Starfield for star counts, speeds, heights and colors.
        /// </summary>
        public static Random Random = new Random();

        public virtual void Update(Point dir, PointF newSpeed)
        {
            Speed = newSpeed;
            Update(dir);
        }
    }

    class Star : StarfieldObject
    {
        public Color Color { get; set; }
        public Star(Color[] clPalette, PointF speed, PointF poc)
            : base(speed, poc)
        {
            // Next's upper bound is exclusive; with the one-color palette StarWarsManager passes
            // in, Next(0, 0) returns 0.
            int i = Random.Next(0, clPalette.Length - 1);
            Color = clPalette[i];
        }

        public override void Draw(Graphics dc)
        {
            // A 1 by 1 rectangle at the current position, drawn under the rotation Starfield.Draw
            // has set.
            dc.FillRectangle(new SolidBrush(Color), Position.X, Position.Y, 1, 1);
        }
    }
}

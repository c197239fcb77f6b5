// Stands in for the slider control of the Krypton family: a track with a thumb that the mouse, the wheel and the
// arrow keys move between Minimum and Maximum.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    public class KryptonSlider : Control
    {
        private int _min, _max = 100, _value;
        private int _thumbSize = 15;
        private Orientation _orientation = Orientation.Horizontal;
        private bool _dragging;

        public KryptonSlider()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.SupportsTransparentBackColor | ControlStyles.Selectable, true);
        }

        public event EventHandler ValueChanged;
        public event ScrollEventHandler Scroll;

        public uint SmallChange { get; set; } = 1;
        public uint LargeChange { get; set; } = 5;
        public int MouseWheelBarPartitions { get; set; } = 10;
        public Size BorderRoundRectSize { get; set; } = new Size(8, 8);
        public Size ThumbRoundRectSize { get; set; } = new Size(8, 8);

        public int ThumbSize { get { return _thumbSize; } set { _thumbSize = Math.Max(1, value); Invalidate(); } }
        public Orientation Orientation { get { return _orientation; } set { _orientation = value; Invalidate(); } }
        public int Minimum { get { return _min; } set { _min = value; if (_max < _min) _max = _min; Value = _value; } }
        public int Maximum { get { return _max; } set { _max = value; if (_min > _max) _min = _max; Value = _value; } }

        public int Value
        {
            get { return _value; }
            set
            {
                int v = Math.Max(_min, Math.Min(_max, value));
                if (v == _value) return;
                _value = v;
                Invalidate();
                ValueChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        /// <summary>Moves the thumb by a scroll action and raises Scroll, as the mouse and keys do.</summary>
        public void ScrollSlider(ScrollEventType type, int oldValue, int newValue)
        {
            Value = newValue;
            Scroll?.Invoke(this, new ScrollEventArgs(type, oldValue, _value, _orientation == Orientation.Horizontal ? ScrollOrientation.HorizontalScroll : ScrollOrientation.VerticalScroll));
        }

        private int Track { get { return Math.Max(1, (_orientation == Orientation.Horizontal ? Width : Height) - _thumbSize); } }

        private Rectangle ThumbRect()
        {
            int pos = _max == _min ? 0 : (int)((long)(_value - _min) * Track / (_max - _min));
            return _orientation == Orientation.Horizontal ? new Rectangle(pos, 0, _thumbSize, Height - 1) : new Rectangle(0, pos, Width - 1, _thumbSize);
        }

        private int ValueAt(Point p)
        {
            int pos = (_orientation == Orientation.Horizontal ? p.X : p.Y) - _thumbSize / 2;
            return _min + (int)((long)pos * (_max - _min) / Track);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle r = ClientRectangle;
            r.Width--; r.Height--;
            using (Pen border = new Pen(SystemColors.ControlDark)) e.Graphics.DrawRectangle(border, r);
            Rectangle thumb = ThumbRect();
            using (Brush b = new SolidBrush(Focused || _dragging ? SystemColors.Highlight : SystemColors.ControlDarkDark)) e.Graphics.FillRectangle(b, thumb);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            Focus();
            _dragging = true;
            ScrollSlider(ScrollEventType.ThumbTrack, _value, ValueAt(e.Location));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragging) ScrollSlider(ScrollEventType.ThumbTrack, _value, ValueAt(e.Location));
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!_dragging) return;
            _dragging = false;
            ScrollSlider(ScrollEventType.EndScroll, _value, _value);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            int step = Math.Max(1, (_max - _min) / Math.Max(1, MouseWheelBarPartitions));
            int delta = e.Delta > 0 ? -step : step;
            ScrollSlider(delta < 0 ? ScrollEventType.SmallDecrement : ScrollEventType.SmallIncrement, _value, _value + delta);
        }

        protected override bool IsInputKey(Keys keyData)
        {
            return keyData == Keys.Up || keyData == Keys.Down || keyData == Keys.Left || keyData == Keys.Right || base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            switch (e.KeyCode)
            {
                case Keys.Left: case Keys.Up: ScrollSlider(ScrollEventType.SmallDecrement, _value, _value - (int)SmallChange); break;
                case Keys.Right: case Keys.Down: ScrollSlider(ScrollEventType.SmallIncrement, _value, _value + (int)SmallChange); break;
                case Keys.PageUp: ScrollSlider(ScrollEventType.LargeDecrement, _value, _value - (int)LargeChange); break;
                case Keys.PageDown: ScrollSlider(ScrollEventType.LargeIncrement, _value, _value + (int)LargeChange); break;
            }
        }
    }
}

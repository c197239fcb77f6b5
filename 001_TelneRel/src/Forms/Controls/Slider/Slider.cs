using System;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Forms.Controls.Slider
{
    /// <summary>The value a slider moved to.</summary>
    public class SliderEventArgs : EventArgs
    {
        public SliderEventArgs(int oldValue, int newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public int OldValue { get; }
        public int NewValue { get; }
    }

    /// <summary>
    /// A track with a thumb, horizontal or vertical, that the mouse, the wheel and the arrow keys
    /// move between Minimum and Maximum in SmallChange steps. With OnMovingValueChanges set,
    /// ValueChanged is raised while the thumb is dragged; otherwise once it is let go.
    /// </summary>
    public class Slider : Control
    {
        public delegate void ValueChangedEventHandler(Slider sender, SliderEventArgs e);

        public event ValueChangedEventHandler ValueChanged;

        private int _min, _max = 100, _value, _small = 1, _dragStart;
        private bool _dragging, _hideTick;
        private ENUM_ORIENTATION _orientation = ENUM_ORIENTATION.Horizontal;
        private const int Thumb = 10;

        public Slider()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.SupportsTransparentBackColor | ControlStyles.Selectable, true);
        }

        public bool OnMovingValueChanges { get; set; }
        public bool HideTick { get { return _hideTick; } set { _hideTick = value; Invalidate(); } }
        public ENUM_ORIENTATION Orientation { get { return _orientation; } set { _orientation = value; Invalidate(); } }
        public int SmallChange { get { return _small; } set { _small = Math.Max(1, value); } }
        public int Minimum { get { return _min; } set { _min = value; if (_max < _min) _max = _min; SetValue(_value, _value); } }
        public int Maximum { get { return _max; } set { _max = value; if (_min > _max) _min = _max; SetValue(_value, _value); } }

        public int Value
        {
            get { return _value; }
            set { SetValue(_value, value); }
        }

        /// <summary>Moves the thumb to newValue (kept within Minimum..Maximum) and raises ValueChanged from oldValue.</summary>
        public void SetValue(int oldValue, int newValue)
        {
            newValue = Math.Max(_min, Math.Min(_max, newValue));
            if (newValue == _value) return;
            _value = newValue;
            Invalidate();
            if (!_dragging || OnMovingValueChanges) Raise(oldValue);
        }

        private void Raise(int oldValue)
        {
            if (ValueChanged != null) ValueChanged(this, new SliderEventArgs(oldValue, _value));
        }

        private bool Horizontal { get { return _orientation == ENUM_ORIENTATION.Horizontal; } }
        private int Track { get { return Math.Max(1, (Horizontal ? Width : Height) - Thumb); } }

        private int ValueAt(Point p)
        {
            int pos = Horizontal ? p.X : Height - p.Y;
            return _min + (int)Math.Round((double)(pos - Thumb / 2) * (_max - _min) / Track);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            IPalette palette = KryptonManager.CurrentGlobalPalette;
            int pos = _max == _min ? 0 : (int)((long)(_value - _min) * Track / (_max - _min));
            Rectangle line = Horizontal ? new Rectangle(Thumb / 2, Height / 2 - 2, Track, 4) : new Rectangle(Width / 2 - 2, Thumb / 2, 4, Track);
            Rectangle thumb = Horizontal ? new Rectangle(pos, 1, Thumb, Height - 3) : new Rectangle(1, Height - Thumb - pos, Width - 3, Thumb);
            using (Brush b = new SolidBrush(palette.GetBackColor1(PaletteBackStyle.InputControlStandalone, PaletteState.Normal))) e.Graphics.FillRectangle(b, line);
            e.Graphics.DrawRectangle(SystemPens.ControlDark, line);
            if (!_hideTick && _max > _min)
                for (int v = _min; v <= _max; v += _small)
                {
                    int t = Thumb / 2 + (int)((long)(v - _min) * Track / (_max - _min));
                    if (Horizontal) e.Graphics.DrawLine(SystemPens.ControlDark, t, Height - 3, t, Height - 1);
                    else e.Graphics.DrawLine(SystemPens.ControlDark, Width - 3, Height - t, Width - 1, Height - t);
                }
            using (Brush b = new SolidBrush(palette.ColorTable.ButtonCheckedGradientMiddle)) e.Graphics.FillRectangle(b, thumb);
            e.Graphics.DrawRectangle(SystemPens.ControlDarkDark, thumb);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            Focus();
            _dragging = true;
            _dragStart = _value;
            SetValue(_value, ValueAt(e.Location));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragging) SetValue(_value, ValueAt(e.Location));
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (!_dragging) return;
            _dragging = false;
            if (!OnMovingValueChanges && _value != _dragStart) Raise(_dragStart);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            SetValue(_value, _value + (e.Delta > 0 ? _small : -_small));
        }

        protected override bool IsInputKey(Keys keyData)
        {
            return keyData == Keys.Left || keyData == Keys.Right || keyData == Keys.Up || keyData == Keys.Down || base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.KeyCode == Keys.Right || e.KeyCode == Keys.Up) SetValue(_value, _value + _small);
            else if (e.KeyCode == Keys.Left || e.KeyCode == Keys.Down) SetValue(_value, _value - _small);
        }
    }
}

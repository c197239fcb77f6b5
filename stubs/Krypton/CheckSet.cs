// Stands in for the Krypton toolkit: the check set, which makes its check buttons act as radio buttons.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;

namespace ComponentFactory.Krypton.Toolkit
{
    public class KryptonCheckSet : Component, ISupportInitialize
    {
        private KryptonCheckButton _checked;
        private bool _updating;

        public KryptonCheckSet() { CheckButtons = new CheckButtonCollection(this); }
        public KryptonCheckSet(IContainer container) : this() { container?.Add(this); }

        public event EventHandler CheckedButtonChanged;

        public CheckButtonCollection CheckButtons { get; }

        /// <summary>When false, the checked button cannot be unchecked except by checking another.</summary>
        public bool AllowUncheck { get; set; }

        public KryptonCheckButton CheckedButton
        {
            get { return _checked; }
            set
            {
                if (value == _checked) return;
                if (value != null && !CheckButtons.Contains(value)) throw new ArgumentOutOfRangeException(nameof(value));
                _updating = true;
                try
                {
                    KryptonCheckButton old = _checked;
                    _checked = value;
                    if (old != null) old.Checked = false;
                    if (value != null) value.Checked = true;
                }
                finally { _updating = false; }
                CheckedButtonChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public int CheckedIndex
        {
            get { return _checked == null ? -1 : CheckButtons.IndexOf(_checked); }
            set { CheckedButton = value < 0 ? null : CheckButtons[value]; }
        }

        public void BeginInit() { }
        public void EndInit() { }

        private void OnButtonChanged(object sender, EventArgs e)
        {
            if (_updating) return;
            KryptonCheckButton button = (KryptonCheckButton)sender;
            if (button.Checked) CheckedButton = button;
            else if (button == _checked)
            {
                if (AllowUncheck) CheckedButton = null;
                else
                {
                    _updating = true;
                    button.Checked = true;
                    _updating = false;
                }
            }
        }

        public class CheckButtonCollection : Collection<KryptonCheckButton>
        {
            private readonly KryptonCheckSet _set;

            internal CheckButtonCollection(KryptonCheckSet set) { _set = set; }

            public void AddRange(KryptonCheckButton[] buttons)
            {
                foreach (KryptonCheckButton button in buttons) Add(button);
            }

            protected override void InsertItem(int index, KryptonCheckButton item)
            {
                base.InsertItem(index, item);
                item.CheckedChanged += _set.OnButtonChanged;
                if (item.Checked) _set.CheckedButton = item;
            }

            protected override void RemoveItem(int index)
            {
                KryptonCheckButton item = this[index];
                item.CheckedChanged -= _set.OnButtonChanged;
                base.RemoveItem(index);
                if (item == _set._checked) _set.CheckedButton = null;
            }

            protected override void ClearItems()
            {
                foreach (KryptonCheckButton item in this) item.CheckedChanged -= _set.OnButtonChanged;
                base.ClearItems();
                _set.CheckedButton = null;
            }
        }
    }
}

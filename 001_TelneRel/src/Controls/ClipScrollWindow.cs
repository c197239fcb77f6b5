/*
 * Two event-argument types carry a value change as an old and a new double, one tagged with a
 * ScrollEventType and a ScrollOrientation, the other with a MouseEventType. Both are exposed to
 * COM and take all data in the constructor; only NewValue can change afterwards.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    [ComVisible(true)]
    public class ClipScrollEventArgs : EventArgs
    {
        private double _oldValue;
        private double _newValue;

        private ScrollOrientation _scrollOrientation;
        private ScrollEventType _type;

        public double NewValue
        {
            get
            {
                return _newValue;
            }

            set
            {
                // Assigning NewValue moves the previous new value into OldValue, e.g. after
                // construction with old 1 and new 5, setting 8 leaves OldValue 5 and NewValue 8.
                _oldValue = _newValue;
                _newValue = value;
            }
        }

        public double OldValue
        {
            get
            {
                return _oldValue;
            }
        }

        public ScrollOrientation ScrollOrientation
        {
            get
            {
                return _scrollOrientation;
            }
        }

        public ScrollEventType Type
        {
            get
            {
                return _type;
            }
        }

        /// <summary>
        /// The old and new values are stored as given, without checking how they relate.
        /// </summary>
        public ClipScrollEventArgs(ScrollEventType type, double oldValue, double newValue, ScrollOrientation scroll)
        {
            _type = type;
            _oldValue = oldValue;
            _newValue = newValue;
            _scrollOrientation = scroll;
        }
    }

    [ComVisible(true)]
    public class ValueChangedEventArgs : EventArgs
    {
        private double _oldValue;
        private double _newValue;

        private MouseEventType _type;

        public double NewValue
        {
            get
            {
                return _newValue;
            }

            // This setter shifts values the same way as in ClipScrollEventArgs: each assignment
            // keeps only the last two values.
            set
            {
                _oldValue = _newValue;
                _newValue = value;
            }
        }

        public double OldValue
        {
            get
            {
                return _oldValue;
            }
        }

        public MouseEventType Type
        {
            get
            {
                return _type;
            }
        }

        public ValueChangedEventArgs(MouseEventType type, double oldValue, double newValue)
        {
            _type = type;
            _oldValue = oldValue;
            _newValue = newValue;
        }
    }
}

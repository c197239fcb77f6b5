/*
 * A text box that lets through only digits, control keys and a single decimal point, and records
 * in FmFrequency whether the text already holds a point.
 */
using System;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel
{
    public class FrequencyTextBox : KryptonTextBox
    {
        private bool _fmFrequency;

        public bool FmFrequency
        {
            get { return _fmFrequency; }
            set { _fmFrequency = value; }
        }

        public FrequencyTextBox()
        {
            _fmFrequency = false;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            // The flag reflects the text before this key is applied, so it turns true only on the
            // key after the point is typed, and any value set from outside is overwritten.
            if (!this.Text.Contains(".") || String.IsNullOrEmpty(this.Text))
                _fmFrequency = false;
            else
                _fmFrequency = true;
            
            if (!Char.IsNumber(e.KeyChar) && !Char.IsControl(e.KeyChar) && (!e.KeyChar.Equals(Char.Parse(".")) || 
                _fmFrequency))
                e.Handled = true;
        }
    }
}

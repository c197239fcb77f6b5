using System;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    /// <summary>
    /// Krypton themed Utility ComboBox class with automatic addition of frequencies in MHz and KHz for AM and FM
    /// </summary>
    public class FrequencyComboBox : KryptonComboBox
    {
        private bool _fmFrequency;
        /// <summary>
        /// if true indicates that the frequency is FM
        /// </summary>
        public bool FmFrequency
        {
            get { return _fmFrequency; }
            set { _fmFrequency = value; }
        }
        /// <summary>
        /// Constructor
        /// </summary>
        public FrequencyComboBox()
        {
            _fmFrequency = false;
        }

        /// <summary>
        /// Catches key events and performs frequency manipulation
        /// </summary>
        /// <param name="e"></param>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            // The FM flag follows the text on every key press: any existing decimal point marks it
            // FM.
            if (!Text.Contains(".") || string.IsNullOrEmpty(Text))
                _fmFrequency = false;
            else
                _fmFrequency = true;
            // Digits and control keys such as Backspace always pass; a decimal point passes only
            // when the text has none yet, and all other keys are dropped.
            if (!Char.IsNumber(e.KeyChar) && !Char.IsControl(e.KeyChar) && (!e.KeyChar.Equals(char.Parse(".")) || _fmFrequency))
                e.Handled = true;                                     
        }

    }

}

using System;
using System.Globalization;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Forms.Controls
{
    /// <summary>
    /// A text box that takes only a number: digits, a leading minus and, with AllowDecimal, one
    /// decimal separator. Value is the number typed, 0 while the text is no number.
    /// </summary>
    public class NumericTextBox : KryptonTextBox
    {
        public bool AllowDecimal { get; set; }

        public decimal Increment { get; set; } = 1;

        public double Value
        {
            get
            {
                double d;
                if (double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, out d)) return d;
                return double.TryParse(Text, NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : 0d;
            }
            set { Text = AllowDecimal ? value.ToString(CultureInfo.CurrentCulture) : ((int)Math.Round(value)).ToString(CultureInfo.CurrentCulture); }
        }

        /// <summary>The value rounded to a whole number.</summary>
        public int GetValue()
        {
            return (int)Math.Round(Value);
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            string sep = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            bool ok = char.IsDigit(e.KeyChar) || char.IsControl(e.KeyChar)
                || (e.KeyChar == '-' && SelectionStart == 0 && !Text.Contains("-"))
                || (AllowDecimal && e.KeyChar.ToString() == sep && !Text.Contains(sep));
            if (!ok) e.Handled = true;
            base.OnKeyPress(e);
        }
    }
}

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using TelneRel.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel.Forms.Controls.Slider;
using TelneRel.VBLikeFunction;
using TelneRel.Forms.Controls;


namespace TelneRel.Controls
{
    /// <summary>
    /// Text box that holds a number and opens a slider pop-up; the slider works in whole steps, so
    /// values are scaled by ten to the power of DecimalPlaces on the way out and divided back on
    /// the way in.
    /// </summary>
    public class ComboNumericSlider : NumericTextBox
    {
        private ButtonSpecAny cmdSlider;
        private double _lastCorrectValue;
        private int _minimun = -999999;
        private int _maximum = 999999;
        private int _decimalPlaces = 0;

        public ComboNumericSlider()
        {
            InitializeComponent();

            this.Enter += new EventHandler(NumericSlider_Enter);
            this.GotFocus += new EventHandler(NumericSlider_GotFocus);
            this.KeyPress += new KeyPressEventHandler(NumericSlider_KeyPress);
            this.TextChanged += new EventHandler(NumericSlider_TextChanged);
        }

        private void InitializeComponent()
        {
            this.cmdSlider = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
            this.cmdSlider.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.Standalone;
            this.cmdSlider.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.DropDown;
            this.cmdSlider.UniqueName = "ADE952305FA842A01094B5508967DECB";
            this.cmdSlider.Click += new System.EventHandler(this.cmdSlider_Click);
            this.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecAny[] {
            this.cmdSlider});
            this.Location = new System.Drawing.Point(30, 67);
            this.Size = new System.Drawing.Size(63, 21);
            this.TabIndex = 0;

            this.SetText(0);
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void NumericSlider_GotFocus(object sender, EventArgs e)
        {
            // Closing any open pop-up when this box takes focus keeps only one picker alive across
            // all these controls.
            FormPropertySingleton.Dispose();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void NumericSlider_Enter(object sender, EventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void NumericSlider_KeyPress(object sender, KeyPressEventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        // Update the control so that it respects the users settings
        // for ensuring only whole numbers and showing the decimal places
        private void NumericSlider_TextChanged(object sender, EventArgs e)
        {
            double dOldValue = this.Value;
            // Rounding to DecimalPlaces before the range check means 2.345 with two places is
            // stored as 2.35 and then checked.
            double dTemp = Math.Round(this.Value, _decimalPlaces);
            // Writing Value only when rounding changed it limits the re-entry into this handler
            // that writing Value may cause.
            if (dTemp != dOldValue)
                this.Value = dTemp;

            // Out-of-range text is replaced by the last value that passed, so typing 1000000
            // against the default maximum 999999 restores the previous number.
            if (dTemp < _minimun || dTemp > _maximum)
                this.SetText(this._lastCorrectValue);
            else
                this._lastCorrectValue = dTemp;
        }

        private void cmdSlider_Click(object sender, EventArgs e)
        {
            // No pop-up is opened inside the designer.
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;

            FormSlider f = FormPropertySingleton.Create(typeof(FormSlider)) as FormSlider;
            if (f == null)
                return;

            f.OnDisposing += new EventHandler(Form_OnDisposing);
            f.OnValueChange += new FormSlider.OnValueChangeEventHandler(Form_OnValueChange);

            // Bounds are scaled into slider units; with two decimal places and a maximum of 999999
            // the product is 99999900; products beyond the int range are held at its limits.
            f.Minimun = (Int32)Math.Max((double)Int32.MinValue, Math.Min((double)Int32.MaxValue, (double)_minimun * Math.Pow(10, _decimalPlaces)));
            f.Maximun = (Int32)Math.Max((double)Int32.MinValue, Math.Min((double)Int32.MaxValue, (double)_maximum * Math.Pow(10, _decimalPlaces)));
            // Increment 0.5 with one decimal place becomes a slider step of 5.
            f.Increment = (int)((double)this.Increment * Math.Pow(10, (double)_decimalPlaces));
            double v = this.Value;
            v *= (Int32)Math.Pow(10, _decimalPlaces);
            // Value 1.25 with two decimal places is sent to the slider as 125.
            f.Value = Convert.ToInt32(v);
            f.StartPosition = FormStartPosition.Manual;
            f.ShowInTaskbar = false;

            Point p = this.PointToScreen(this.Location);
            if (this.Parent != null)
                p = this.Parent.PointToScreen(this.Location);

            // If the pop-up would run past the bottom of the working area it opens above the box,
            // otherwise below; in both cases its right edge lines up with the box.
            if (p.Y + f.Height > Screen.FromControl(this).WorkingArea.Height)
                f.Location = new Point(p.X - f.Width + this.Width, p.Y - f.Height);
            else
                f.Location = new Point(p.X - f.Width + this.Width, p.Y + this.Height);

            f.Show(this);
        }

        //
        // For some reason when VS2008 Disposes the form the IDE closes too.
        //
        protected override void Dispose(bool disposing)
        {
            FormPropertySingleton.Dispose();

            // Remove the event handler
            this.Enter -= new EventHandler(NumericSlider_Enter);
            this.TextChanged -= new EventHandler(NumericSlider_TextChanged);
            this.KeyPress -= new KeyPressEventHandler(NumericSlider_KeyPress);
            if (this.cmdSlider != null) this.cmdSlider.Click -= new System.EventHandler(this.cmdSlider_Click);
            
            base.Dispose(disposing);
        }
        /// <summary>
        /// Gets or sets the minimum value for the control
        /// </summary>
        public int Minimum
        {
            // Setting a minimum above the maximum clamps it to the maximum and shows that value as
            // the text.
            get { return _minimun; }
            set
            {
                if (value > _maximum)
                {
                    value = _maximum;
                    this.SetText((double)value);
                }
                _minimun = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the maximum value for the control
        /// </summary>
        public int Maximum
        {
            get { return _maximum; }
            set
            {
                // Setting a maximum below the minimum clamps it to the minimum and shows that
                // value as the text.
                if (value < _minimun)
                {
                    value = _minimun;
                    this.SetText((double)value);
                }
                _maximum = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// Gets or sets the number of decimal places for the slider
        /// </summary>
        public int DecimalPlaces
        {
            get { return this._decimalPlaces; }
            set
            {
                // Decimal places are held between 0 and 5.
                if (value < 0) value = 0;
                if (value > 5) value = 5;

                //The AllowDecimal is used to determine 
                //if the textbox only accepts whole numbers
                base.AllowDecimal = (value > 0);

                _decimalPlaces = value;
                this.Invalidate();
            }
        }

        #region "Slider events"

        private void Form_OnDisposing(object sender, EventArgs e)
        {
            FormSlider f = sender as FormSlider;
            if (f == null)
                return;

            f.OnValueChange -= Form_OnValueChange;
            f.OnDisposing -= Form_OnDisposing;
            f = null;
        }

        private void Form_OnValueChange(SliderEventArgs e)
        {
            // Slider values come back scaled, so the true parameter divides them back down.
            this.SetText((double)e.NewValue, true);
        }

        private void SetText(double dValue)
        {
            this.SetText(dValue, false);
        }

        private void SetText(double dValue, bool bCalculate)
        {
            // Convert the slider value to the format for the control
            if (bCalculate)
                dValue = dValue / Math.Pow(10, _decimalPlaces);

            // Invariant culture keeps the decimal point as a dot whatever the user's locale, and
            // the pattern drops trailing zeros up to ten places.
            string s = String.Format(System.Globalization.CultureInfo.InvariantCulture.NumberFormat, "{0:0.##########}", dValue);
            this.Text = s;
            this.Invalidate();
        }

        #endregion
    }
}

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using TelneRel.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    /// <summary>
    /// Text box for a whole-number angle with a dial pop-up; typed text and the pop-up are kept in
    /// step through the shared form instance.
    /// </summary>
    public class ComboAngle : KryptonTextBox
    {
        private ButtonSpecAny cmdAngle;
        private int _angle = 0;

        public ComboAngle()
        {
            InitializeComponent();

            this.Increment = 1;
            this.Text = _angle.ToString();

            this.Enter += new EventHandler(ComboAngle_Enter);
            this.GotFocus += new EventHandler(ComboAngle_GotFocus);
            this.KeyPress += new KeyPressEventHandler(ComboAngle_KeyPress);
            this.TextChanged += new EventHandler(ComboAngle_TextChanged);
        }

        private void InitializeComponent()
        {
            this.cmdAngle = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
            this.cmdAngle.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.Standalone;
            this.cmdAngle.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.DropDown;
            this.cmdAngle.UniqueName = "ADE952305FA842A01094B5508967DECA";
            this.cmdAngle.Click += new System.EventHandler(this.cmdAngle_Click);
            this.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecAny[] {
            this.cmdAngle});
            this.Location = new System.Drawing.Point(30, 67);
            this.Size = new System.Drawing.Size(63, 21);
            this.TabIndex = 0;

            this.Text = _angle.ToString();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboAngle_GotFocus(object sender, EventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboAngle_Enter(object sender, EventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboAngle_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Only digit characters and control keys such as Backspace reach the text; every other
            // key is swallowed.
            if (!Char.IsDigit(e.KeyChar) && !Char.IsControl(e.KeyChar)) e.Handled = true;

            FormPropertySingleton.Dispose();
        }

        private void ComboAngle_TextChanged(object sender, EventArgs e)
        {
            // Empty or non-numeric text reads as angle 0 and is not passed on to an open dial.
            if (String.IsNullOrEmpty(this.Text) || !VBLikeFunction.VBLikeFunction.IsNumeric(this.Text))
            {
                this._angle = 0;
            }
            else
            {
                // Numeric text that is not a whole int, such as a decimal or a value out of
                // range, reads as angle 0 and is not passed on to an open dial.
                int parsed;
                if (!Int32.TryParse(this.Text, out parsed))
                {
                    this._angle = 0;
                    return;
                }
                this._angle = parsed;
                FormAngle f = FormPropertySingleton.Instance as FormAngle;
                if (f == null)
                    return;

                // An open dial follows the typed value.
                f.Angle = _angle;

                this.Invalidate();
            }
        }

        private void cmdAngle_Click(object sender, EventArgs e)
        {
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;

            FormAngle f = FormPropertySingleton.Create(typeof(FormAngle)) as FormAngle;
            if (f == null)
                return;

            f.OnDisposing += new EventHandler(Form_OnDisposing);
            f.OnValueChange += new FormAngle.OnValueChangeEventHandler(Form_OnValueChange);

            f.Angle = _angle;
            f.StartPosition = FormStartPosition.Manual;
            f.ShowInTaskbar = false;

            Point p = this.PointToScreen(this.Location);
            if (this.Parent != null)
                p = this.Parent.PointToScreen(this.Location);

            // The form is shown before it is sized and placed, so its final Height is known when
            // choosing above or below.
            f.Show();
            // The dial is square, 15 pixels wider than the box.
            f.Size = new Size(this.Width + 15, this.Width + 15);

            if (p.Y + f.Height > Screen.FromControl(this).WorkingArea.Height)
                f.Location = new Point(p.X - f.Width + this.Width, p.Y - f.Height);
            else
                f.Location = new Point(p.X - f.Width + this.Width, p.Y + this.Height);
        }

        private void SetReturnValue()
        {
            FormAngle f = FormPropertySingleton.Instance as FormAngle;
            if (f == null)
                return;

            // The angle is read back from the dial while it is still the shared instance, which is
            // why this runs first in the disposing handler.
            this._angle = ((FormAngle)f).Angle;
            this.RefreshText();
        }

        private void RefreshText()
        {
            this.Text = _angle.ToString();
            this.Invalidate();
        }

        //
        // For some reason when VS2008 Disposes the form the IDE closes too.
        //
        protected override void Dispose(bool disposing)
        {
            FormPropertySingleton.Dispose();

            // Remove the event handler
            this.Enter -= new EventHandler(ComboAngle_Enter);
            this.KeyPress -= new KeyPressEventHandler(ComboAngle_KeyPress);
            if (this.cmdAngle != null) this.cmdAngle.Click -= new System.EventHandler(this.cmdAngle_Click);

            base.Dispose(disposing);
        }
        /// <summary>
        /// Gets or sets the value of the angle.
        /// </summary>
        public int Angle
        {
            get { return _angle; }
            set 
            { 
                _angle = value;
                RefreshText();
            }
        }

        #region "Text property wrapper code for IntelliSense"

        /// <summary>
        /// Determines the text content to be fomat.
        /// </summary>
        /// <returns>The caption.</returns>
        [Browsable(false)]
        public override string Text
        {
            // Call base to ensure default behavior
            get { return base.Text; }
            set { base.Text = value; }
        }
        #endregion

        #region "Angle events"
        // Track when the value changes
        private void Form_OnValueChange(int angle)
        {
            _angle = angle;
            RefreshText();
        }

        // Track when the form dies
        private void Form_OnDisposing(object sender, EventArgs e)
        {
            // The final angle is taken before the handlers are detached.
            this.SetReturnValue();

            FormAngle f = sender as FormAngle;
            if (f == null)
                return;

            f.OnValueChange -= Form_OnValueChange;
            f.OnDisposing -= Form_OnDisposing;
            f = null;
        }
        #endregion

        /// <summary>
        /// Gets or sets the value that is changed when changed by the mouse scroll.
        /// </summary>
        [Browsable(false)]
        [DefaultValue(1)]
        public Int32 Increment { get; set; }

        /// <summary>
        /// Provides event for mouse scroll
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            // One wheel notch moves the angle by Increment either way; a zero delta changes
            // nothing.
            if (e.Delta > 0)
                this.Angle += this.Increment;
            else if (e.Delta < 0)
                this.Angle -= this.Increment;

            base.OnMouseWheel(e);
        }
    }
}

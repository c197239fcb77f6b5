/*
 * Edits a two-part offset as text of the form "X;Y" and keeps it in step with a FormShadow
 * drop-down window. Key presses are filtered to numeric characters and a single ';', and every
 * text change is parsed back into the PointF field and handed to an open FormShadow. The window's
 * value-change event writes its offset back as text, which is then parsed again. The drop-down
 * button creates the window through FormPropertySingleton and places it under or above the box.
 * Mouse-wheel turns shift both coordinates by Increment.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing;
using TelneRel.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    public class ComboShadow : KryptonTextBox
    {
        private ButtonSpecAny cmdAngle;
        private PointF _offset = new PointF(0.0F, 0.0F);

        public ComboShadow()
        {
            InitializeComponent();

            // Runs before the TextChanged handler is attached, so the starting "0.0;0.0" is
            // neither parsed nor sent to a window.
            this.SetText();

            this.Enter += new EventHandler(ComboShadow_Enter);
            this.GotFocus += new EventHandler(ComboShadow_GotFocus);
            this.KeyPress += new KeyPressEventHandler(ComboShadow_KeyPress);
            this.TextChanged += new EventHandler(ComboShadow_TextChanged);

            // Each wheel notch moves X and Y by this amount.
            this.Increment = 1;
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

            this.SetText();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboShadow_GotFocus(object sender, EventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboShadow_Enter(object sender, EventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboShadow_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Only digits, the sign, the decimal point, the separator ';' and control keys get through the first test.
            if (!Char.IsDigit(e.KeyChar) && e.KeyChar != ';' && e.KeyChar != '-' && e.KeyChar != '.' && !Char.IsControl(e.KeyChar)) e.Handled = true;

            // Once the text holds a ';', a second ';' is swallowed.
            if(e.KeyChar == ';' && base.Text.Contains(";"))e.Handled = true;

            FormPropertySingleton.Dispose();
        }

        private void ComboShadow_TextChanged(object sender, EventArgs e)
        {
            // Empty text resets the offset to the origin and returns without updating a window.
            if (String.IsNullOrEmpty(this.Text))
            {
                this._offset = new Point(0, 0);
            }
            else
            {
                // Half-typed text such as "1;" fails to parse and yields (0,0), which is still
                // sent to an open window.
                this._offset = GetText();
                FormShadow f = FormPropertySingleton.Instance as FormShadow;
                if (f == null)
                    return;

                f.Offset = _offset;

                this.Invalidate();
            }
        }

        private void cmdAngle_Click(object sender, EventArgs e)
        {
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;

            FormShadow f = FormPropertySingleton.Create(typeof(FormShadow)) as FormShadow;
            if (f == null)
                return;

            f.OnDisposing += new EventHandler(Form_OnDisposing);
            f.OnValueChange += new FormShadow.OnValueChangeEventHandler(Form_OnValueChange);

            // Seeds the window with the box's current offset before it is shown.
            f.Offset = this._offset;
            f.StartPosition = FormStartPosition.Manual;
            f.ShowInTaskbar = false;

            Point p = this.PointToScreen(this.Location);
            if (this.Parent != null)
                p = this.Parent.PointToScreen(this.Location);

            // With this fixed size the X below puts the window's right edge at the box's right
            // edge. It opens under the box unless p.Y + 94 passes the working-area height: p.Y 700
            // with height 768 gives Y 606, above the box.
            f.Size = new Size(158, 94);

            if (p.Y + f.Height > Screen.FromControl(this).WorkingArea.Height)
                f.Location = new Point(p.X - f.Width + this.Width, p.Y - f.Height);
            else
                f.Location = new Point(p.X - f.Width + this.Width, p.Y + this.Height);

            f.Show();
        }

        private void SetReturnValue()
        {
            FormShadow f = FormPropertySingleton.Instance as FormShadow;
            if (f == null)
                return;

            // Writes the box's offset into the window and redraws the text; values chosen in the
            // window reach the box through Form_OnValueChange.
            f.Offset = this._offset;
            this.RefreshText();
        }

        private void RefreshText()
        {
            this.SetText();
            this.Invalidate();
        }

        private void SetText()
        {
            // Each coordinate gets one decimal in invariant culture, so (1.5, -2) gives
            // "1.5;-2.0". Setting Text fires TextChanged, which reparses this text into the field,
            // so an X of 1.26 ends up stored as 1.3.
            this.Text = String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:0.0}", this._offset.X) + ";" +
                    String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0:0.0}", this._offset.Y);
        }

        private PointF GetText()
        {
            PointF p = new PointF();

            if (String.IsNullOrEmpty(this.Text))
                return p;

            // The split must give exactly two parts; "1;2;3" set through Text, or "5", returns the
            // origin.
            string[] s = this.Text.Split(new char[]{';'});

            if (s == null || s.Length != 2)
                return p;

            string v1 = s[0].Trim();
            string v2 = s[1].Trim();

            s = null;

            float f1 = 0F;

            // NumberStyles.Any with invariant culture takes '.' as the decimal point and also
            // allows signs, spaces and group separators. If either part fails, for example an
            // empty one, the whole result is the origin rather than keeping the other coordinate.
            if (!float.TryParse(v1,
                System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out f1))
                return p;

            float f2 = 0F;

            if (!float.TryParse(v2,
                System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out f2))
                return p;

            p = new PointF(f1, f2);
            return p;
        }

        //
        // For some reason when VS2008 Disposes the form the IDE closes too.
        //
        protected override void Dispose(bool disposing)
        {
            FormPropertySingleton.Dispose();

            // Remove the event handler
            this.Enter -= new EventHandler(ComboShadow_Enter);
            this.KeyPress -= new KeyPressEventHandler(ComboShadow_KeyPress);
            if (this.cmdAngle != null) this.cmdAngle.Click -= new System.EventHandler(this.cmdAngle_Click);

            base.Dispose(disposing);
        }

        /// <summary>
        /// Gets or sets the value of the Point.
        /// </summary>
        public PointF Offset
        {
            get { return this._offset; }
            set
            {
                this._offset = value;
                this.RefreshText();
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

        #region "ShadowColor events"
        // Track when the value changes
        private void Form_OnValueChange(PointF offset)
        {
            // RefreshText's text write fires TextChanged, which sends the reparsed offset back to
            // the open window.
            this._offset = offset;
            RefreshText();
        }

        // Track when the form dies
        private void Form_OnDisposing(object sender, EventArgs e)
        {
            // Runs before the handlers are removed, while the window can still be reached through
            // FormPropertySingleton.Instance.
            this.SetReturnValue();

            FormShadow f = sender as FormShadow;
            if (f == null)
                return;

            f.OnValueChange -= this.Form_OnValueChange;
            f.OnDisposing -= this.Form_OnDisposing;
            f = null;
        }
        #endregion

        [Browsable(false)]
        [DefaultValue(1)]
        public Int32 Increment { get; set; }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            // With Increment 1, one notch up moves (1.5, -2.0) to (2.5, -1.0); a Delta of zero
            // changes nothing.
            if (e.Delta > 0)
                this.Offset = new PointF(this.Offset.X + this.Increment, this.Offset.Y + this.Increment);
            else if (e.Delta < 0)
                this.Offset = new PointF(this.Offset.X - this.Increment, this.Offset.Y - this.Increment);

            base.OnMouseWheel(e);
        }
    }
}

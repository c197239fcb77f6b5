/*
 * Shows a ContentAlignments value as read-only text and lets the user pick a new one from a
 * FormContentAlignments window opened by the embedded drop-down button. The button click creates
 * that window through FormPropertySingleton, seeds it with the current alignment and places it
 * under or above the box. When the window disposes, its Alignment is read back through
 * FormPropertySingleton.Instance and written as text. Focus, entry and key presses each call
 * FormPropertySingleton.Dispose.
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
    public class ComboContentAlignments : KryptonTextBox
    {
        private ButtonSpecAny cmdAlignment;
        /// <summary>
        /// Constructor and InitializeComponent both write this value's name as the text, so the box
        /// never starts empty.
        /// </summary>
        private ContentAlignments _alignment = ContentAlignments.MiddleCenter;

        public ComboContentAlignments()
        {
            InitializeComponent();

            this.Text = _alignment.ToString();
            // Read-only, so the text changes only through Alignment or the drop-down window;
            // nothing parses typed text back into the field.
            this.ReadOnly = true;

            this.Enter += new EventHandler(ComboContentAlignment_Enter);
            this.GotFocus += new EventHandler(ComboContentAlignment_GotFocus);
            this.KeyPress += new KeyPressEventHandler(ComboContentAlignment_KeyPress);
        }

        private void InitializeComponent()
        {
            this.cmdAlignment = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
            this.cmdAlignment.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.Standalone;
            this.cmdAlignment.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.DropDown;
            this.cmdAlignment.UniqueName = "ADE952305FA842A01094B5508967DECD";
            this.cmdAlignment.Click += new System.EventHandler(this.cmdSlider_Click);
            this.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecAny[] {
            this.cmdAlignment});
            this.Location = new System.Drawing.Point(30, 67);
            this.Size = new System.Drawing.Size(63, 21);
            this.TabIndex = 0;

            this.Text = _alignment.ToString();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboContentAlignment_GotFocus(object sender, EventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboContentAlignment_Enter(object sender, EventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        /// <summary>
        /// Make sure only one form is active
        /// </summary>
        private void ComboContentAlignment_KeyPress(object sender, KeyPressEventArgs e)
        {
            FormPropertySingleton.Dispose();
        }

        private void cmdSlider_Click(object sender, EventArgs e)
        {
            // At design time no window is created, so clicking the button in the designer does
            // nothing.
            if (LicenseManager.UsageMode == LicenseUsageMode.Designtime)
                return;

            FormContentAlignments f = FormPropertySingleton.Create(typeof(FormContentAlignments)) as FormContentAlignments;
            if (f == null)
                return;

            f.OnDisposing += new EventHandler(Form_OnDisposing);
            f.Alignment = _alignment;
            f.StartPosition = FormStartPosition.Manual;
            f.ShowInTaskbar = false;

            // Location is in parent coordinates, so the parent's PointToScreen gives the box's
            // top-left corner on screen; the first line stands only when there is no parent.
            Point p = this.PointToScreen(this.Location);
            if (this.Parent != null)
                p = this.Parent.PointToScreen(this.Location);

            // Making the window as wide as the box turns the X below into p.X, so the window's
            // left edge lines up with the box's.
            f.Size = new Size(this.Width, f.Height);

            // Opens above when the window would cross the bottom of the working area: with p.Y
            // 700, window height 120 and working height 768, 820 is too far, so Y becomes 580.
            if (p.Y + f.Height > Screen.FromControl(this).WorkingArea.Height)
                f.Location = new Point(p.X - f.Width + this.Width, p.Y - f.Height);
            else
                f.Location = new Point(p.X - f.Width + this.Width, p.Y + this.Height);

            f.Show(this);
        }
        private void SetReturnValue()
        {
            FormContentAlignments f = FormPropertySingleton.Instance as FormContentAlignments;
            if (f == null)
                return;

            this._alignment = ((FormContentAlignments)f).Alignment;
            this.RefreshText();
        }

        private void RefreshText()
        {
            this.Text = _alignment.ToString();
            this.Invalidate();
        }

        private void Form_OnDisposing(object sender, EventArgs e)
        {
            // Reads the chosen alignment first; if Instance is not a FormContentAlignments at that
            // moment, the text keeps its old value.
            this.SetReturnValue();

            FormContentAlignments f = sender as FormContentAlignments;
            if (f == null)
                return;

            // Detaching drops the window's reference back to this box.
            f.OnDisposing -= Form_OnDisposing;
            f = null;
        }

        //
        // For some reason when VS2008 Disposes the form the IDE closes too.
        //
        protected override void Dispose(bool disposing)
        {
            FormPropertySingleton.Dispose();

            // Remove the event handler
            this.Enter -= new EventHandler(ComboContentAlignment_Enter);
            this.KeyPress -= new KeyPressEventHandler(ComboContentAlignment_KeyPress);
            if (this.cmdAlignment != null) this.cmdAlignment.Click -= new System.EventHandler(this.cmdSlider_Click);

            base.Dispose(disposing);
        }

        /// <summary>
        /// Gets or sets the content alignment shown in the control.
        /// </summary>
        public ContentAlignments Alignment
        {
            get { return this._alignment; }
            set
            {
                this._alignment = value;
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
    }
}

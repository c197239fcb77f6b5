/*
 * Starts the Guitar Hero easter egg over a form. It hides everything inside the form's single top
 * control and covers that control with a GuitarHeroPictureBox showing a screenshot of it. It then
 * routes the form's key presses to the game. Dispose releases the picture box, while the key
 * handlers stay attached and check for null.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TelneRel.ScreenCapture;

namespace TelneRel.EasterEgg.GuitarHero
{
    public class GuitarHero : IEasterEgg, IDisposable
    {
        #region PROPERTIES

        public string Key
        {
            get { return key; }
        }

        #endregion PROPERTIES

        #region FIELDS

        private string key = "121";
        private GuitarHeroPictureBox picEasterEgg;

        #endregion
        #region EVENTS

        public event RefreshRequest OnRefreshRequest;

        #endregion EVENTS

        #region CONSTRUCTORS

        public GuitarHero()
        {

        }

        #endregion CONSTRUCTORS

        #region METHODS
        public bool Initialize(System.Windows.Forms.Form form)
        {
            bool bReturn = false;
            if (form == null)
                return bReturn;
            if (form.Controls == null)
                return bReturn;
            // Only a form with exactly one top-level control is accepted, and each failed check
            // returns false before anything is changed.
            if (form.Controls.Count != 1)
                return bReturn;

            System.Windows.Forms.Control mycontrol = (System.Windows.Forms.Control)form.Controls[0];
            if (mycontrol == null)
                return bReturn;
            if (mycontrol.Controls == null)
                return bReturn;

            // Children are hidden before the picture box is added, so the game itself stays
            // visible.
            foreach (Control c in mycontrol.Controls)
                c.Visible = false;

            this.picEasterEgg = new GuitarHeroPictureBox();
            this.picEasterEgg.BackColor = Color.Transparent;
            this.picEasterEgg.Location = new System.Drawing.Point(0, 0);
            this.picEasterEgg.Name = "picEasterEgg";
            // Placed at (0,0) with the control's full size, so the picture box covers the whole
            // control.
            this.picEasterEgg.Size = new System.Drawing.Size(mycontrol.Width, mycontrol.Height);
            this.picEasterEgg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picEasterEgg.TabIndex = 19;
            this.picEasterEgg.TabStop = false;
            this.picEasterEgg.Image = ScreenCapture.ScreenCapture.CaptureWindow(mycontrol.Handle, (float)0.3);
            this.picEasterEgg.Visible = true;
            mycontrol.Controls.Add(this.picEasterEgg);

            // KeyPreview makes the form receive key events before the focused control, so keys
            // reach the game whatever has focus. KeyData includes modifier keys, so Shift+Q does
            // not match the plain Q that StaticNote compares against.
            form.KeyPreview = true;
            form.KeyDown += (object s, KeyEventArgs e) =>
            {
                // Checked on each event because Dispose sets the field to null while these
                // handlers stay subscribed.
                if (this.picEasterEgg != null)
                    this.picEasterEgg.KeyPressedDown(e.KeyData);
            };
            form.KeyUp += (object s, KeyEventArgs e) =>
            {
                if (this.picEasterEgg != null)
                    this.picEasterEgg.KeyPressedUp(e.KeyData);
            };
            bReturn = true;
            return bReturn;
        }

        public void Dispose()
        {
            // The null check makes a second Dispose call do nothing.
            if (picEasterEgg == null)
                return;

            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
        #endregion METHODS
    }
}

/*
 * Starts the Pong easter egg over a form. As in the Guitar Hero version, it accepts only a form
 * with exactly one top control and hides that control's children. It then covers the control with
 * a PongPictureBox showing a screenshot of it. No key handlers are attached here, and Dispose
 * releases the picture box.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TelneRel.ScreenCapture;

namespace TelneRel.EasterEgg.Pong
{
    public class BasicPong : IEasterEgg, IDisposable
    {
        #region PROPERTIES

        public string Key
        {
            get { return key; }
        }

        #endregion PROPERTIES

        #region FIELDS

        private string key = "555";
        private PongPictureBox picEasterEgg;

        #endregion


        #region CONSTRUCTORS

        public BasicPong()
        {

        }

        public bool Initialize(System.Windows.Forms.Form form)
        {
            bool bReturn = false;

            if (form == null)
                return bReturn;
            if (form.Controls == null)
                return bReturn;
            // Any failed check returns false with the form left unchanged.
            if (form.Controls.Count != 1)
                return bReturn;

            Control mycontrol = (Control)form.Controls[0];
            if (mycontrol == null)
                return bReturn;
            if (mycontrol.Controls == null)
                return bReturn;

            // Hiding runs before the picture box is added, so the picture box itself stays
            // visible.
            foreach (Control c in mycontrol.Controls)
                c.Visible = false;


            this.picEasterEgg = new PongPictureBox();
            this.picEasterEgg.BackColor = Color.Transparent;
            this.picEasterEgg.Location = new System.Drawing.Point(0, 0);
            this.picEasterEgg.Name = "picEasterEgg";
            // Placed at (0,0) with the control's size, so it covers the whole control.
            this.picEasterEgg.Size = new System.Drawing.Size(mycontrol.Width, mycontrol.Height);
            this.picEasterEgg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.picEasterEgg.TabIndex = 19;
            this.picEasterEgg.TabStop = false;
            this.picEasterEgg.Image = ScreenCapture.ScreenCapture.CaptureWindow(mycontrol.Handle, (float)0.3);
            this.picEasterEgg.Visible = true;
            mycontrol.Controls.Add(this.picEasterEgg);

            bReturn = true;
            return bReturn;
        }

        #endregion CONSTRUCTORS

        #region EVENTS

        public event RefreshRequest OnRefreshRequest;

        #endregion EVENTS

        #region METHODS

        public void Dispose()
        {
            // The null check makes repeated Dispose calls do nothing.
            if (picEasterEgg == null)
                return;

            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
        #endregion METHODS
    }
}

/*
 * Turns the controls of a form's single container into floating copies that fade in and out and
 * jump around the screen. Initialize screenshots each child and hands one StarTrekForm per capture
 * to a StarTrekPictureBox, which drives their animation. It then hides the original children. Key
 * presses on the form go to that picture box until Dispose unhooks the handler and disposes the
 * picture box, which closes and disposes the floating forms.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using TelneRel.ScreenCapture;
using System.Drawing;
using System.Drawing.Imaging;

namespace TelneRel.EasterEgg.StarTrek
{
    class StarTrek : IEasterEgg, IDisposable
    {
        #region Events
        public event RefreshRequest OnRefreshRequest;
        #endregion Events

        #region Private members
        private StarTrekPictureBox picEasterEgg;
        private string key = "047";
        /// <summary>
        /// Form whose KeyDown currently carries keyHandler; it is kept so the same delegate can be
        /// unsubscribed on a later Initialize or in Dispose.
        /// </summary>
        private Form keyForm;
        private KeyEventHandler keyHandler;
        #endregion Private members

        #region Public properties
        public string Key
        {
            get { return key; }
        }
        #endregion Public properties

        #region Constructor
        public StarTrek()
        {
        }
        #endregion Constructor

        #region Public Methods

        /// <summary>
        /// Captures an image of each child of the single container, shows each image as a floating
        /// layered window at the child's screen position, and hides the original children.
        /// </summary>
        public bool Initialize(Form form)
        {
            bool ret = false;

            // Check the argument
            if (form == null) return ret;
            if (form.Controls == null) return ret;
            // Only a form holding exactly one container qualifies; otherwise nothing is changed
            // and false is returned.
            if (form.Controls.Count != 1) return ret;

            // Retrieve the Form components
            Control ctrl = form.Controls[0];
            if (ctrl == null) return ret;
            if (ctrl.Controls == null) return ret;

            List<StarTrekForm> txResult = new List<StarTrekForm>();

            int count = ctrl.Controls.Count;
            for (int i = 0; i < count; i++)
            {
                Control c = ctrl.Controls[i];
                if (c == null)
                {
                    continue;
                }

                try
                {
                    // The using block disposes the capture, so it is copied into a new Bitmap that
                    // the StarTrekForm keeps. That form is placed at the child's top-left corner
                    // in screen coordinates. A child whose capture throws is skipped.
                    using (Image img = ScreenCapture.ScreenCapture.CaptureWindow(c.Handle))
                    {
                        if (img != null)
                            txResult.Add(new StarTrekForm(new Bitmap(img,img.Size),c.PointToScreen(Point.Empty)));
                    }
                }
                catch { }
            }
            
            // Create the wallpaper
            picEasterEgg = new StarTrekPictureBox();
            picEasterEgg.BackColor = Color.Transparent;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new System.Drawing.Size(ctrl.Width, ctrl.Height);
            picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Image = null;
            picEasterEgg.Visible = true;

            // The picture box is added only after the capture loop, so it is never one of the
            // captured children.
            ctrl.Controls.Add(picEasterEgg);

            // KeyPreview lets the form see keys before the focused child does. Any earlier handler
            // is removed first, so calling Initialize twice does not stack handlers.
            form.KeyPreview = true;
            if (keyForm != null) keyForm.KeyDown -= keyHandler;
            keyForm = form;
            keyHandler = delegate(Object s, KeyEventArgs e)
            {
                if (picEasterEgg != null)
                    picEasterEgg.KeyPressedDown(e.KeyData);
            };
            form.KeyDown += keyHandler;

            // BeamMeUp shows the floating forms and starts the timer. Only after that are the
            // container's children hidden, the new picture box among them, so the floating copies
            // are what stays on screen.
            if (picEasterEgg.BeamMeUp(txResult))
            {
                foreach (Control c in ctrl.Controls)
                    c.Visible = false;
            }

            txResult = null;
            ret = true;

            return ret;
        }

        public void Dispose()
        {
            if (keyForm != null)
            {
                keyForm.KeyDown -= keyHandler;
                keyForm = null;
            }
            if (picEasterEgg == null) return;

            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
        #endregion Public Methods
    }
}

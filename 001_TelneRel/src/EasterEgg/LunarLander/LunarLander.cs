/*
 * Provides the lunar-lander easter egg. Initialize accepts only a form whose single top-level
 * control is a container. It hides that container's children and adds a LunarLanderPictureBox over
 * them, showing a capture of the container as its first image. It then routes the form's key
 * presses to the picture box. Dispose releases the picture box and clears the field, which turns
 * the already attached key handlers into no-ops.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.LunarLander
{
    internal class LunarLander : IEasterEgg, IDisposable
    {
        #region Variables

        private string key = "013";
        private LunarLanderPictureBox picEasterEgg;

        #endregion
        #region Properties

        public string Key
        {
            get { return key; }
        }

        #endregion
        #region Events

        public event RefreshRequest OnRefreshRequest;

        #endregion
        #region Constructor

        public LunarLander()
        {
        }

        #endregion
        #region Methods

        public bool Initialize(Form form)
        {
            bool retval = false;
            // Returns false without changing anything for a null form, a null control collection,
            // or a form whose top-level control count is not exactly one.
            if (form == null)
                return retval;
            else if (form.Controls == null)
                return retval;
            else if (form.Controls.Count != 1)
                return retval;
            else
            {
                // The hidden children and the added picture box both belong to this single
                // control, not to the form itself.
                Control c = form.Controls[0];

                if (c == null)
                    return retval;
                else if (c.Controls == null)
                    return retval;
                else
                {
                    // Hiding all controls
                    foreach (Control ctrl in c.Controls)
                        ctrl.Visible = false;

                    // Creating the main picture box
                    this.picEasterEgg = new LunarLanderPictureBox();
                    this.picEasterEgg.BackColor = Color.Transparent;
                    this.picEasterEgg.Location = new Point(0, 0);
                    this.picEasterEgg.Name = "picEasterEgg";
                    this.picEasterEgg.Size = new Size(c.Width, c.Height);
                    this.picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
                    this.picEasterEgg.TabIndex = 19;
                    this.picEasterEgg.TabStop = false;
                    
                    // Previewing the screen capture
                    this.picEasterEgg.Image = ScreenCapture.ScreenCapture.CaptureWindow(c.Handle, 0.3f);
                    this.picEasterEgg.Visible = true;

                    // Bringing to the form
                    c.Controls.Add(this.picEasterEgg);

                    // Setting interaction && handling events
                    form.KeyPreview = true;

                    // The handlers stay attached to the form after Dispose; the null check makes
                    // them do nothing once the picture box is gone.
                    form.KeyDown += delegate(object s, KeyEventArgs e)
                    {
                        if (this.picEasterEgg != null)
                            this.picEasterEgg.KeyPressedDown(e.KeyData);
                    };

                    form.KeyUp += delegate(object s, KeyEventArgs e)
                    {
                        if (this.picEasterEgg != null)
                            this.picEasterEgg.KeyPressedUp(e.KeyData);
                    };
                    
                    retval = true;
                    return retval;
                }
            }
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            if (this.picEasterEgg == null)
                return;

            this.picEasterEgg.Dispose();
            this.picEasterEgg = null;
        }

        #endregion
    }
}

/*
 * Provides an easter egg that takes over a form whose only top-level control is a container: it
 * hides that container's children and lays a full-size KITTPictureBox over them. Initialize does
 * all of the setup and reports whether it took place. Dispose releases the picture box and clears
 * the field, so calling it again, or calling it before Initialize, does nothing.
 */
using System;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.KITT
{
    internal class KITT : IEasterEgg, IDisposable
    {
        #region Variables

        /// <summary>
        /// Fixed value that callers read through the read-only Key property.
        /// </summary>
        private string key = "982";
        private KITTPictureBox picEasterEgg;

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

        public KITT()
        {
        }

        #endregion
        #region Methods

        public bool Initialize(Form form)
        {
            bool retval = false;
            // Each guard returns false before anything on the form is touched: a null form, a null
            // control collection, or a form that does not have exactly one top-level control (zero
            // controls and two controls both fail).
            if (form == null)
                return retval;
            else if (form.Controls == null)
                return retval;
            else if (form.Controls.Count != 1)
                return retval;
            else
            {
                // That single control is used as the container: its children are hidden and the
                // picture box is added to it.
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
                    this.picEasterEgg = new KITTPictureBox();
                    this.picEasterEgg.BackColor = System.Drawing.Color.Transparent;
                    this.picEasterEgg.Location = new System.Drawing.Point(0, 0);
                    this.picEasterEgg.Name = "picEasterEgg";
                    // Covers the container at its size at the time of this call; no docking or
                    // anchoring is set here.
                    this.picEasterEgg.Size = new System.Drawing.Size(c.Width, c.Height);
                    this.picEasterEgg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
                    this.picEasterEgg.TabIndex = 19;
                    this.picEasterEgg.TabStop = false;
                    this.picEasterEgg.Visible = true;

                    // Bringing to the form
                    c.Controls.Add(this.picEasterEgg);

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
            // Returning early on null keeps Dispose safe to call twice, and safe to call when
            // Initialize failed or never ran.
            if (this.picEasterEgg == null)
                return;

            this.picEasterEgg.Dispose();
            this.picEasterEgg = null;
        }

        #endregion
    }
}

/*
 * Swaps the content of a form for a RockPaperScissorsPanel game. Initialize accepts only a form
 * whose sole child is a container control. It hides every control in that container and adds a
 * light gray panel that fills the container. It also disposes the panel when the form starts
 * closing. Dispose releases the panel as well, so the panel can be disposed from either path.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace TelneRel.EasterEgg.RockPaperScissors
{
    internal class RockPaperScissors : IEasterEgg, IDisposable
    {
        #region Private Members

        /// <summary>
        /// Fixed identifier returned through Key.
        /// </summary>
        private string key = "245";
        private RockPaperScissorsPanel picEasterEgg = null;

        #endregion

        #region Public Events

        public event RefreshRequest OnRefreshRequest;

        #endregion

        #region Public Properties

        public string Key
        {
            get
            {
                return this.key;
            }
        }

        #endregion

        #region Constructor(s)

        public RockPaperScissors() : base()
        {
            
        }
        #endregion

        #region Public Members

        public bool Initialize(Form form)
        {
            bool initResult = false;
            Control ctrlContentContainer;

            if (form == null) return initResult;
            if (form.Controls == null) return initResult;
            // Any layout other than exactly one top-level child leaves the form untouched and
            // returns false.
            if (form.Controls.Count != 1) return initResult;

            ctrlContentContainer = form.Controls[0];

            if (ctrlContentContainer == null) return initResult;
            if (ctrlContentContainer.Controls == null) return initResult;

            //
            // hide other controls
            //
            foreach (Control c in ctrlContentContainer.Controls) c.Visible = false;

            this.picEasterEgg = new RockPaperScissorsPanel();
            this.picEasterEgg.BackColor = Color.Beige;
            this.picEasterEgg.Location = new Point(0, 0);
            this.picEasterEgg.Name = "picEasterEgg";
            // The size is taken once here; the panel recomputes its score area in OnResize
            // whenever this size changes.
            this.picEasterEgg.Size = new Size(ctrlContentContainer.Width, ctrlContentContainer.Height);
            this.picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picEasterEgg.TabIndex = 19;
            this.picEasterEgg.TabStop = false;
            // This replaces the Beige set above, so the panel background is light gray.
            this.picEasterEgg.BackColor = Color.LightGray;
            this.picEasterEgg.Visible = true;

            ctrlContentContainer.Controls.Add(this.picEasterEgg);

            form.KeyPreview = true;
            // The field is not cleared here, so a later Dispose disposes the panel again; the
            // panel's own Dispose nulls each image after releasing it, so the second pass finds
            // none to release.
            form.FormClosing += (s, e) => { if (this.picEasterEgg != null) this.picEasterEgg.Dispose(); };

            initResult = true;
            return initResult;
        }

        #endregion

        #region IDisposable

        public void Dispose()
        {
            if (this.picEasterEgg == null) return;
            this.picEasterEgg.Dispose();
            this.picEasterEgg = null;
        }

        #endregion
    }
}

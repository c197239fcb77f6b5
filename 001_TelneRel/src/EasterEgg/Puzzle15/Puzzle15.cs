/*
 * Swaps the content of a form for a Puzzle15PictureBox easter egg. Initialize accepts only a form
 * whose sole child is a container control. It hides everything in that container and adds a black
 * picture box the size of the container at its origin. It then forwards the form's KeyUp events to
 * the box's KeyPressedUp. Dispose releases the box and clears the field, after which the forwarded
 * KeyUp events are ignored.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace TelneRel.EasterEgg.Puzzle15
{
    internal class Puzzle15 : IEasterEgg, IDisposable
    {
        #region Private Members

        /// <summary>
        /// Fixed identifier returned through Key.
        /// </summary>
        private string key = "015";
        private Puzzle15PictureBox picEasterEgg = null;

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

        public Puzzle15() : base()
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
            // Any layout other than exactly one top-level child makes Initialize return false
            // without changing the form.
            if (form.Controls.Count != 1) return initResult;

            ctrlContentContainer = form.Controls[0];

            if (ctrlContentContainer == null) return initResult;
            if (ctrlContentContainer.Controls == null) return initResult;

            //
            // hide other controls
            //
            foreach (Control c in ctrlContentContainer.Controls) c.Visible = false;

            this.picEasterEgg = new Puzzle15PictureBox();
            this.picEasterEgg.BackColor = Color.Transparent;
            this.picEasterEgg.Location = new Point(0, 0);
            this.picEasterEgg.Name = "picEasterEgg";
            // The size is copied once from the container, so later container resizes are not
            // followed here.
            this.picEasterEgg.Size = new Size(ctrlContentContainer.Width, ctrlContentContainer.Height);
            this.picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            this.picEasterEgg.TabIndex = 19;
            this.picEasterEgg.TabStop = false;
            // This later assignment replaces the Transparent set above, so the box paints black.
            this.picEasterEgg.BackColor = Color.Black;
            this.picEasterEgg.Visible = true;

            ctrlContentContainer.Controls.Add(this.picEasterEgg);

            // KeyPreview lets the form raise KeyUp before the focused child control, so keys reach
            // the box even though it has TabStop off.
            form.KeyPreview = true;
            // The handler stays attached after Dispose, so it checks the field for null before
            // forwarding.
            form.KeyUp += (s, e) => { if (this.picEasterEgg != null) this.picEasterEgg.KeyPressedUp(e); };

            initResult = true;
            return initResult;
        }

        #endregion

        #region IDisposable

        public void Dispose()
        {
            // A second Dispose call finds the field null and returns at once.
            if (this.picEasterEgg == null) return;
            this.picEasterEgg.Dispose();
            this.picEasterEgg = null;
        }

        #endregion
    }
}

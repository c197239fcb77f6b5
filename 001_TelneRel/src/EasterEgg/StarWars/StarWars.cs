/*
 * Replaces the contents of a form's single container with the scrolling-text animation. Initialize
 * hides every child of the container and takes the text of a KryptonRichTextBox among them. It
 * then adds a ScrollerPictureBox the size of the container and starts it with that text. Dispose
 * disposes the picture box.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.EasterEgg.StarWars
{
    class StarWars : IEasterEgg, IDisposable
    {
        #region Events
        public event RefreshRequest OnRefreshRequest;
        #endregion Events

        #region Private members
        private ScrollerPictureBox picEasterEgg;
        private string key = "327";
        #endregion Private members

        #region Public properties
        public string Key
        {
           get { return key; } 
        }
        #endregion Public properties

        #region Constructor
        public StarWars()
        {
        }
        #endregion Constructor

        #region Public Methods

        public bool Initialize(Form form)
        {
            bool ret = false;

            // Check the argument
            if (form == null) return ret;
            if (form.Controls == null) return ret;
            // Works only when the form holds exactly one container; otherwise false is returned
            // and nothing is hidden.
            if (form.Controls.Count != 1) return ret;

            // Retrieve the Form components
            Control ctrl = form.Controls[0];
            if (ctrl == null) return ret;
            if (ctrl.Controls == null) return ret;

            string NewYear = string.Empty;

            foreach (Control c in ctrl.Controls)
            {
                if (c == null) 
                {
                    continue;
                }
                c.Visible = false;

                // Children that are not a KryptonRichTextBox are hidden but otherwise skipped. If
                // several match, the last one's text wins; if none match, the scroller starts with
                // an empty string.
                if (!typeof(KryptonRichTextBox).IsAssignableFrom(c.GetType())) continue;
                NewYear = ((KryptonRichTextBox)c).Text;
            }
            // Create the wallpaper
            picEasterEgg = new ScrollerPictureBox();
            picEasterEgg.BackColor = Color.Black;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new Size(ctrl.Width, ctrl.Height);
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;

            ctrl.Controls.Add(picEasterEgg);

            // Start splits the text into lines and places the block just below the bottom edge
            // before the timer starts.
            picEasterEgg.Start(NewYear);

            ret = true;

            return ret;
        }

        public void Dispose()
        {
            if (picEasterEgg == null) return;

            picEasterEgg.Dispose();
            picEasterEgg = null;
        }


        
        #endregion Public Methods
    }
}

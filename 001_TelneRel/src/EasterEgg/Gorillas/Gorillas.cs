/*
 * Turns a form into a game surface. Initialize accepts only a form with exactly one top-level
 * container, hides everything inside it, and fills it with a blue GorillasPictureBox. It then
 * hands the form and picture box to a GorillasGame and returns the result of that game's Start.
 * Closing the form calls Dispose, which disposes the game and the picture box.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace TelneRel.EasterEgg.Gorillas
{
    internal class Gorillas : IEasterEgg, IDisposable
    {
        public event RefreshRequest OnRefreshRequest;

        #region <Public Properties>

        public string Key
        {
            get { return key; }
        }

        #endregion


        #region <Private Members>

        GorillasPictureBox picEasterEgg = null;

        GorillasGame game = null;

        string key = "450";

        #endregion


        #region <Public Methods>

        public Gorillas()
        {
            
        }

        public bool Initialize(Form form)
        {
            bool bReturn = false;

            if (form == null)
                return bReturn;
            if (form.Controls == null)
                return bReturn;
            // Any other control count makes Initialize return false before anything on the form is
            // changed.
            if (form.Controls.Count != 1)
                return bReturn;
            Control mainContainer = form.Controls[0];
            if (mainContainer == null)
                return bReturn;
            if (mainContainer.Controls == null)
                return bReturn;
            // Existing controls are only hidden, so they stay in the container under the new
            // picture box.
            foreach (Control ctrl in mainContainer.Controls)
                ctrl.Visible = false;
           
            picEasterEgg = new GorillasPictureBox();
            picEasterEgg.BackColor = Color.Blue;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new Size(mainContainer.Width, mainContainer.Height);
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;
            mainContainer.Controls.Add(picEasterEgg);
            // Dock is set after the box is added, so it tracks the container's size from then on,
            // not just the initial Width and Height.
            picEasterEgg.Dock = System.Windows.Forms.DockStyle.Fill;

            // Dispose is tied to the form closing, so the game and picture box are released
            // without the caller calling Dispose.
            form.FormClosed += (object s, FormClosedEventArgs e) =>
            {
                Dispose();
            };

            game = new GorillasGame(form, picEasterEgg);
            bReturn = game.Start();

            return bReturn;
        }

        public void Dispose()
        {
            if (game != null)
                game.Dispose();
            if (picEasterEgg != null)
                picEasterEgg.Dispose();
            // Only the picture box reference is cleared; game keeps its reference after disposal.
            picEasterEgg = null;
        }

        #endregion
    }
}

/*
 * Hides the contents of a form, lays a gray MinesweeperPanel over them and sends the form's key-up
 * events to that panel. Initialize must succeed before any key reaches the panel. Dispose releases
 * the panel and clears the field, after which the key handler, which stays attached, does nothing
 * because it checks for null.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace TelneRel.EasterEgg.Minesweeper
{
    internal class Minesweeper : IEasterEgg, IDisposable
    {
        #region PUBLIC EVENTS
        public event RefreshRequest OnRefreshRequest;
        #endregion

        #region PUBLIC PROPETIES
        public string Key
        {
            get
            {
                return key;
            }
        }
        #endregion

        #region PRIVATE FIELDS
        private MinesweeperPanel picEasterEgg;
        private string key = "992";
        #endregion

        #region CONSTRUCTORS
        public Minesweeper()
        {
        }
        #endregion

        #region PUBLIC METHODS
        public bool Initialize(Form form)
        {
            bool initialized = false;

            if (form == null) return initialized;
            if (form.Controls == null) return initialized;
            // Only a form with exactly one top-level control qualifies; zero or two children
            // return false before anything is changed.
            if (form.Controls.Count != 1) return initialized;

            Control baseControl = form.Controls[0];

            if (baseControl == null) return initialized;
            if (baseControl.Controls == null) return initialized;

            // Only direct children are hidden; they are not removed, so they stay in the control
            // tree beneath the panel.
            foreach (Control control in baseControl.Controls)
                control.Visible = false;

            picEasterEgg = new MinesweeperPanel();

            picEasterEgg.BackColor = Color.Gray;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            // The size is copied from the base control once, here.
            picEasterEgg.Size = new Size(baseControl.Width, baseControl.Height);
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;

            baseControl.Controls.Add(picEasterEgg);

            // KeyPreview lets the form see key events even when a child control has focus, so the
            // panel still receives them through the handler below.
            form.KeyPreview = true;
            form.KeyUp += (s, e) =>
            {
                if (picEasterEgg != null) picEasterEgg.KeyPressedUp(e);
            };
            initialized = true;

            return initialized;
        }

        public void Dispose()
        {
            if (picEasterEgg == null) return;
            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
        #endregion
    }
}

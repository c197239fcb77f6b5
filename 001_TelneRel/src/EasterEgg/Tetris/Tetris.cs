/*
 * Turns the host form into a Tetris screen. Initialize hides every control inside the form's
 * single container and lays a stretched TetrisPictureBox over the container's full size. It then
 * forwards the form's key presses to that box through KeyPreview and a stored handler. Dispose
 * uses the stored form and handler to unhook the forwarding and releases the box, but only after
 * an Initialize that got past its checks.
 */
using System;
using System.Drawing;
using System.Windows.Forms;


namespace TelneRel.EasterEgg.Tetris
{
    /// <summary>
    /// Easter-Egg TETRIS
    /// </summary>
    internal class Tetris : IEasterEgg, IDisposable
    {
        public event RefreshRequest OnRefreshRequest;

        public string Key
        {
            get { return key; }
        }
        private string key = "121";

        private TetrisPictureBox picEasterEgg;
        private Form hostForm;
        private KeyEventHandler keyDownHandler;

        public Tetris()
        { }

        /// <summary>
        /// Returns false and changes nothing unless the form has exactly one child control, so a
        /// form holding a menu strip plus a panel (two controls) is rejected.
        /// </summary>
        public bool Initialize(Form form)
        {
            bool ret = false;
            if (form == null) return ret;
            if (form.Controls == null) return ret;
            if (form.Controls.Count != 1) return ret;
            Control parent = form.Controls[0];
            if (parent == null) return ret;
            if (parent.Controls == null) return ret;
            // Hides the container's existing controls so the game surface is the only thing shown;
            // Dispose does not make them visible again.
            foreach (Control ctrl in parent.Controls) ctrl.Visible = false;
            //===========================
            picEasterEgg = new TetrisPictureBox();
            picEasterEgg.BackColor = System.Drawing.Color.Transparent;
            picEasterEgg.Location = new System.Drawing.Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new System.Drawing.Size(parent.Width, parent.Height);
            picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;
            parent.Controls.Add(picEasterEgg);
            // KeyPreview lets the form see key events before the focused control, so the picture
            // box gets keys even though it never takes focus.
            form.KeyPreview = true;
            // The delegate is kept in a field so Dispose can unsubscribe this exact instance.
            keyDownHandler = (s, e) =>
            {
                picEasterEgg.KeyDown(e);
            };
            hostForm = form;
            form.KeyDown += keyDownHandler;
            // Reports success once the game is in place.
            ret = true;
            return ret;
        }

        public void Dispose()
        {
            // A null picture box means Initialize never built the game, so there is nothing to
            // unhook or release.
            if (picEasterEgg == null) return;
            if (hostForm != null && keyDownHandler != null) hostForm.KeyDown -= keyDownHandler;
            hostForm = null;
            keyDownHandler = null;
            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
    }
}

/*
 * Hides every child of the form's single top-level control and lays a picture box of the same size
 * over it, showing a screen capture of that control taken at initialization. The form's key
 * presses and releases are then passed on to that box. Initialize returns false without changing
 * anything unless the form has exactly one top-level control. Dispose releases the box, after
 * which the key handlers do nothing.
 */
namespace TelneRel.EasterEgg.Pong {
    using System;
    using System.Linq;
    using System.Windows.Forms;
    using System.Drawing;
    using TelneRel;
    using TelneRel.ScreenCapture;                  // ScreenCapture

    /// <summary>
    /// Pong EasterEgg
    /// </summary>
    class Pong : IEasterEgg, IDisposable {

        /// <summary>
        /// OnRefreshRequest
        /// </summary>
        public event RefreshRequest OnRefreshRequest;

        /// <summary>
        /// Easter egg key
        /// </summary>
        public string Key {
            get { return key; }
        }
        /// <summary>
        /// Fixed value returned by Key; no shown code assigns it again.
        /// </summary>
        private string key = "975";

        /// <summary>
        /// easter egg image
        /// </summary>
        private PongPongPictureBox picEasterEgg;

        /// <summary>
        /// Constructor
        /// </summary>
        public Pong() {
            ;
        }

        /// <summary>
        /// Pong EasterEgg initialization
        /// </summary>
        /// <param name="form">form</param>
        public bool Initialize(Form form) {
            bool ret = false;
            Control ctl;

            // Each guard returns false before any control is touched, so a form with zero or
            // several top-level controls is left as it was.
            if (null == form) { return ret; }
            if (null == (form.Controls)) { return ret; }
            if (1 != (form.Controls.Count)) { return ret; }
            ctl = form.Controls[0];
            if (null == ctl) { return ret; }
            if (null == (ctl.Controls)) { return ret; }

            // The children are hidden rather than removed, so they keep their places under the
            // overlay.
            foreach (Control c in ctl.Controls) { c.Visible = false; }
            picEasterEgg = new PongPongPictureBox();
            picEasterEgg.BackColor = Color.Transparent;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new Size(ctl.Width, ctl.Height);
            picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Image = ScreenCapture.CaptureWindow(ctl.Handle, 0.3f);
            picEasterEgg.Visible = true;
            ctl.Controls.Add((Control)picEasterEgg);

            // KeyPreview lets the form see key events before the focused control does, so the box
            // receives keys whichever control has focus.
            form.KeyPreview = true;
            // The handlers are never unsubscribed; the null check is what makes them do nothing
            // after Dispose clears the field.
            form.KeyDown += new KeyEventHandler((s, e) => { if (null != picEasterEgg) { picEasterEgg.PlayerKeyDown(e.KeyData); } });
            form.KeyUp += new KeyEventHandler((s, e) => { if (null != picEasterEgg) { picEasterEgg.PlayerKeyUp(e.KeyData); } });

            ret = true;
            return ret;
        }

        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose() {
            if (null == picEasterEgg) { return; }
            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
    }
}

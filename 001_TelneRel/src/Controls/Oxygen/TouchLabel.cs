/*
 * Gives a standard Label the same touch support as TouchControl: a TouchObject decodes window
 * messages, and the label re-raises them as its own internal TouchDown, TouchUp and TouchMove
 * events. Forwarders are attached in the constructor and detached on dispose. The window handle is
 * registered with the object once it exists and unregistered as it goes away. WndProc lets Decode
 * inspect each message first and marks decoded ones as handled. Event arguments and the object's
 * sender pass through untouched.
 */
using System;
using System.Security.Permissions;
using System.Windows.Forms;

namespace TelneRel.Controls.Oxygen
{
    public class TouchLabel : Label
    {
        #region Events

        /// <summary>
        /// Occurred when a touch is formed.
        /// </summary>
        internal event EventHandler<WMTouchEventArgs> TouchDown;

        /// <summary>
        /// Occurs when a touch is released.
        /// </summary>
        internal event EventHandler<WMTouchEventArgs> TouchUp;

        /// <summary>
        /// Occurs when a touch in moving.
        /// </summary>
        internal event EventHandler<WMTouchEventArgs> TouchMove;

        #endregion

        private TouchObject toucher = null;

        [SecurityPermission(SecurityAction.Demand)]
        public TouchLabel()
        {
            // Built in the constructor, so the handle callbacks below can use it without checking
            // for null.
            toucher = new TouchObject(this);
            toucher.TouchDown += ForwardTouchDown;
            toucher.TouchUp += ForwardTouchUp;
            toucher.TouchMove += ForwardTouchMove;
        }

        private void ForwardTouchDown(object sender, WMTouchEventArgs e)
        {
            // The local copy keeps the null test and the invocation on the same delegate even if
            // subscribers change in between.
            EventHandler<WMTouchEventArgs> handler = TouchDown;
            if (handler != null) handler(sender, e);
        }

        private void ForwardTouchUp(object sender, WMTouchEventArgs e)
        {
            EventHandler<WMTouchEventArgs> handler = TouchUp;
            if (handler != null) handler(sender, e);
        }

        private void ForwardTouchMove(object sender, WMTouchEventArgs e)
        {
            EventHandler<WMTouchEventArgs> handler = TouchMove;
            if (handler != null) handler(sender, e);
        }

        protected override void Dispose(bool disposing)
        {
            if (toucher != null)
            {
                // Unsubscribing first leaves the object with no delegates that reach back into
                // this label once it is disposed.
                toucher.TouchDown -= ForwardTouchDown;
                toucher.TouchUp -= ForwardTouchUp;
                toucher.TouchMove -= ForwardTouchMove;
            }
            base.Dispose(disposing);
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            // Runs after the base handler, passing the label's own window handle.
            if (!toucher.Registry(this.Handle)) { }
        }

        protected override void OnHandleDestroyed(EventArgs e)
        {
            // Runs before the base handler tears the window down, so the handle is still that of
            // this label.
            if (!toucher.Unregistry(this.Handle)) { }
            base.OnHandleDestroyed(e);
        }

        [System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name = "FullTrust")]
        protected override void WndProc(ref Message m)
        {
            // The message goes to Decode by reference first; the flag notes whether it was taken
            // as a touch message.
            bool fTouchMessage = toucher != null && toucher.Decode(ref m);
            base.WndProc(ref m);
            // Decoded touch messages get a result of 1, set after the base procedure so it
            // overrides the base value.
            if (fTouchMessage) m.Result = new IntPtr(1);
        }
    }
}

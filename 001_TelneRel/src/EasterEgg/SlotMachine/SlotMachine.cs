/*
 * Hooks the slot machine game into a host form. Initialize hides every child of the form's single
 * top-level control, lays a SlotMachinePanel over that control's whole area and forwards the
 * form's KeyUp events to the panel. Dispose detaches the key handler and disposes the panel. Key
 * exposes the fixed string "777".
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace TelneRel.EasterEgg.SlotMachine
{
    class SlotMachine : IEasterEgg, IDisposable
    {
        private SlotMachinePanel picEasterEgg = null;
        private Form hostForm = null;
        /// <summary>
        /// Kept so Dispose can remove the same delegate instance; a new lambda with the same body
        /// would not match the subscription.
        /// </summary>
        private KeyEventHandler keyUpHandler = null;

        public string Key
        {
            get
            {
                return key;
            }
        }
        private string key = "777"; //$NON-NLS-1$

        #region Constructors

        public SlotMachine()
        {
        }

        #endregion

        #region Callbacks

        /// <summary>
        /// Occurs when on refresh request.
        /// </summary>
        public event RefreshRequest OnRefreshRequest;

        #endregion

        #region Public Methods

        public bool Initialize(Form form)
        {
            bool rtnValue = false;
            Control tabControl;
            if (form == null) return rtnValue;
            if (form.Controls == null) return rtnValue;
            // Only a form with exactly one top-level control is accepted. Each failed check
            // returns false before anything on the form is changed.
            if (form.Controls.Count != 1) return rtnValue;
            tabControl = form.Controls[0];
            if (tabControl == null) return rtnValue;
            if (tabControl.Controls == null) return rtnValue;

            #region Remove image panels from form

            // Existing children are hidden, not removed, so the panel added below is the only
            // visible content.
            foreach (Control ctrl in tabControl.Controls)
            {
                ctrl.Visible = false;
            }

            #endregion

            #region picBox Initialize

            picEasterEgg = new SlotMachinePanel();
            picEasterEgg.BackColor = Color.Gray;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg"; //$NON-NLS-1$
            picEasterEgg.Size = new Size(tabControl.Width, tabControl.Height);
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;

            tabControl.Controls.Add(picEasterEgg);

            // KeyPreview lets the form see key events before the focused child, so digit and
            // Escape keys reach the panel whatever has focus.
            form.KeyPreview = true;
            keyUpHandler = new KeyEventHandler((s, e) =>
            {
                if (picEasterEgg != null) picEasterEgg.KeyPressedUp(e);
            });
            hostForm = form;
            form.KeyUp += keyUpHandler;

            rtnValue = true;
            #endregion

            return rtnValue;
        }

        #endregion

        #region Helper Methods

        /// <summary>
        /// IDispose.
        /// </summary>
        public void Dispose()
        {
            // The handler is removed before the references are cleared, since afterwards it could
            // no longer be found to detach.
            if (hostForm != null && keyUpHandler != null) hostForm.KeyUp -= keyUpHandler;
            hostForm = null;
            keyUpHandler = null;
            if (picEasterEgg == null) return;
            picEasterEgg.Dispose();
            picEasterEgg = null;
        }

        #endregion
    }
}

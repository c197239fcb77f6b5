/*
 * Rewrites a form's visible text into Morse code once, when Initialize runs. The form must have
 * exactly one top-level control. The form itself and each direct child of that control go through
 * Helpers.Translate, which only changes the types it recognises, and controls nested deeper are
 * not reached.
 */
using System;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.MorseCode
{
    internal class MorseCode : IEasterEgg, IDisposable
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
        private string key = "101";
        #endregion

        #region CONSTRUCTORS
        public MorseCode()
        {
        }
        #endregion

        #region PUBLIC METHODS
        public bool Initialize(Form form)
        {
            bool initialized = false;

            if (form == null) return initialized;
            if (form.Controls == null) return initialized;
            if (form.Controls.Count != 1) return initialized;

            Control baseControl = form.Controls[0];

            if (baseControl == null) return initialized;
            if (baseControl.Controls == null) return initialized;

            // Helpers.Translate takes a ref Control, so the form has to be copied into a local of
            // that type before it can be passed.
            Control f = form as Control;
            Helpers.Translate(ref f);
            f = null;

            for (int i = 0; i < baseControl.Controls.Count; i++)
            {
                Control c = baseControl.Controls[i];
                Helpers.Translate(ref c);
                c = null;
            }
            // Calling Initialize again leaves already translated text as it is, because dots,
            // dashes and spaces are passed through unchanged.
            initialized = true;

            return initialized;
        }
        public void Dispose() { } //NOT NEEDED AS STATIC
        #endregion
    }
}

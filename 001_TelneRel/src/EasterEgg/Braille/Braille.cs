/*
 * Replaces the child controls of a form's only top-level control with dot-drawing copies made by
 * Helpers.Clone, then hides each original so only the copy shows in its place. Initialize does the
 * whole swap in one call and reports whether the form had the expected shape. Dispose has nothing
 * to release.
 */
using System;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Braille
{
    internal class Braille : IEasterEgg, IDisposable
    {
        #region Events
        public event RefreshRequest OnRefreshRequest;
        #region Properties
        public string Key { get { return key; } }
        #endregion
        private string key = "110";
        #endregion

        #region Constructors
        public Braille() { }
        #endregion

        #region Methods
        /// <summary>
        /// Returns false without changing anything when the form is null, does not hold exactly one
        /// control, or that control has no child collection. A child whose clone comes back null
        /// keeps its original visible, and the method still returns true.
        /// </summary>
        public bool Initialize(Form form)
        {
            bool result = false;
            if (form == null) return result;
            if (form.Controls == null) return result;
            if (form.Controls.Count != 1) return result;
            Control closeButton = form.Controls[0];
            if (closeButton == null) return result;
            if (closeButton.Controls == null) return result;
            foreach (Control control in closeButton.Controls)
            {
                Control clone = Helpers.Clone(control);
                if (clone == null) continue;
                clone.Name = control.Name;
                clone.Location = control.Location;
                closeButton.Controls.Add(clone);
                clone.Dock = control.Dock;
                clone.Anchor = control.Anchor;
                clone = null;
                // The original stays in the collection but is hidden, which leaves the clone as
                // the visible control at the same position, dock and anchor.
                control.Visible = false;
            }
            result = true;
            return result;
        }
        public void Dispose() { }
        #endregion
    }
}

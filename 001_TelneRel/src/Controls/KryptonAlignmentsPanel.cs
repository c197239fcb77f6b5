/*
 * Lets the user pick one of ten content alignments from a grid of check buttons grouped in a
 * single check set, with each button's Tag set in the designer to its ContentAlignments value.
 * Setting ContentAlignment checks the matching button without raising OnAlignmentChanged, because
 * bLoading is set while SetAlignment runs and kAlignment_CheckedButtonChanged ignores changes
 * during that time. User clicks and other checked-button changes go through LaunchAlignment, which
 * reads the checked button's Tag back into _align and raises the event.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Krypton = ComponentFactory.Krypton.Toolkit;
namespace TelneRel.Controls
{
    public partial class KryptonAlignmentsPanel : KryptonBasicPanel
    {
        #region Variables

        /// <summary>
        /// True only while SetAlignment moves the checked button, so the CheckedButtonChanged it
        /// causes is not reported as a user change.
        /// </summary>
        private bool bLoading = false;

        private ContentAlignments _align = ContentAlignments.Auto;
        public ContentAlignments ContentAlignment
        {
            get { return _align; }
            set
            {
                _align = value;
                SetAlignment();
            }
        }

        public delegate void OnAlignmentChangedEventHandler(ContentAlignments e);
        public event OnAlignmentChangedEventHandler OnAlignmentChanged;

        #endregion

        #region builders

        public KryptonAlignmentsPanel()
        {
            InitializeComponent();
            InitializeLanguage();
        }

        #endregion

        #region privadas

        private void InitializeLanguage()
        { 
        }

        private void SetAlignment()
        {
            if (kAlignment == null || kAlignment.CheckButtons == null) return;
            bLoading = true;
            foreach (Krypton.KryptonCheckButton kButton in kAlignment.CheckButtons)
            {
                if (kButton == null || kButton.Tag == null) return;
                ContentAlignments ca = (ContentAlignments) kButton.Tag;
                // Buttons are matched by the value in their Tag; for example, Auto checks chkAuto,
                // the full-width button in the fourth row.
                if (ca != _align) continue;
                kAlignment.CheckedButton = kButton;
                break;
            }
            bLoading = false;
        }

        private void LaunchAlignment()
        {
            if (kAlignment.CheckedButton == null) return;
            if (kAlignment.CheckedButton.Tag == null) return;
            // _align is updated before the event is raised, so handlers that read ContentAlignment
            // see the new value.
            _align = (ContentAlignments)kAlignment.CheckedButton.Tag;
            if (OnAlignmentChanged != null) OnAlignmentChanged(_align);
        }

        #endregion

        #region eventos

        private void CheckButton_Click(object sender, EventArgs e)
        {
            LaunchAlignment();
        }

        private void kAlignment_CheckedButtonChanged(object sender, EventArgs e)
        {
            if (bLoading) return;
            LaunchAlignment();
        }

        #endregion
    }
}

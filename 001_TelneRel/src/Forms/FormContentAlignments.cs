/*
 * Provides a borderless, manually positioned form that holds one alignment panel. Alignment reads
 * and writes the panel's ContentAlignment, and any alignment the panel reports as chosen leads
 * straight to the base class's FormOnClose.
 */
using System.Drawing;
using System.Windows.Forms;

using TelneRel.Controls;

namespace TelneRel.Forms
{
    public partial class FormContentAlignments : FormProperty
    {
        #region Variable

        public TelneRel.Controls.ContentAlignments Alignment
        {
            get
            {
                // Without a panel the getter reports Auto and the setter drops the value.
                if (pnlAlignment == null)
                    return TelneRel.Controls.ContentAlignments.Auto;

                return pnlAlignment.ContentAlignment;
            }
            set
            {
                if (pnlAlignment == null)
                    return;

                pnlAlignment.ContentAlignment = value;
            }
        }

        #endregion

        #region Function

        public FormContentAlignments()
        {
            InitializeComponent();
            InitializeLanguage();
        }

        private void InitializeLanguage()
        {
        }

        /// <summary>
        /// Callers read the choice through Alignment, since the panel already holds it.
        /// </summary>
        private void pnlAlignment_OnAlignmentChanged(ContentAlignments e)
        {
            FormOnClose();
        }

        #endregion
    }
}

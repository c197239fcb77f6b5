/*
 * Wraps one angle dial in a borderless form. Angle reads or writes the dial's value, and each real
 * change the dial reports stamps dtTimer and is passed on through OnValueChange.
 */
using TelneRel.Controls;
using System;
using System.Windows.Forms;

namespace TelneRel.Forms
{
    public partial class FormAngle : FormProperty
    {
        public FormAngle()
        {
            InitializeComponent();
            InitializeLanguage();
        }
        public int Angle
        {
            get
            {
                // Before InitializeComponent creates the panel, reads return 0 and writes are
                // dropped.
                if (pnlAngle == null) return 0;
                return pnlAngle.Angle;
            }
            set
            {
                if (pnlAngle == null) return;
                pnlAngle.Angle = value;
            }
        }
        public delegate void OnValueChangeEventHandler(int angle);
        public event OnValueChangeEventHandler OnValueChange;
        private void InitializeLanguage()
        {

        }
        private void pnlAngle_AngleChanged(int iOldAngle, int iNewAngle)
        {
            // When the old and new angles are equal, nothing happens, so listeners hear only real
            // changes.
            if (iOldAngle == iNewAngle) return;
            dtTimer = DateTime.UtcNow.ToOADate();
            if (OnValueChange != null) OnValueChange(iNewAngle);
        }
    }

}

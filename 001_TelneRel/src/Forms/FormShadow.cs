/*
 * Edits a shadow offset as an angle and a distance through a dial, a slider and two numeric boxes.
 * Setting Offset splits the point into whole degrees and a whole distance and loads them into the
 * controls with bSuspend set, so the resulting text changes are ignored and OnValueChange is not
 * raised. Dial and slider moves only write into the boxes. Nums_TextChanged then checks the
 * ranges, syncs the dial and slider under bSuspend, and calls CalcPoint, which rebuilds _offset
 * and raises OnValueChange.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TelneRel.Controls;
using TelneRel.Forms.Controls;
using TelneRel.Forms.Controls.Slider;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Forms
{
    public partial class FormShadow : FormProperty
    {
        public FormShadow()
        {
            InitializeComponent();
            InitializeLanguage();
        }
        public PointF Offset
        {
            get
            {
                return _offset;
            }
            set
            {
                _offset = value;
                SetVariables();
            }
        }
        private bool bSuspend = false;
        private PointF _offset = new PointF(0, 0);
        public delegate void OnValueChangeEventHandler(PointF offset);
        public event OnValueChangeEventHandler OnValueChange;
        private void InitializeLanguage()
        {
            Translator.Instance.Push<string>(x => lblDistance.Values.Text = Translator.Instance.T(x), "Distance");
            Translator.Instance.Push<string>(x => lblAngle.Values.Text = Translator.Instance.T(x), "Angle");
        }
        private void SetVariables()
        {
            bSuspend = true;
            // Math.Floor rounds toward negative infinity, so 45.7 degrees gives 45 and -0.5 gives
            // -1.
            int iAngle = (int) Math.Floor(AngleRadius.PointToDegrees(_offset));
            if (iAngle != int.MinValue) pnlAngle.Angle = iAngle; else pnlAngle.Angle = 0;
            int iDistance = (int) Math.Floor(AngleRadius.PointToDistance(_offset));
            sliDistance.Value = iDistance;
            numDistance.Text = sliDistance.Value.ToString();
            bSuspend = false;
        }
        private void CalcPoint(int iDistance, int iAngle)
        {
            _offset = AngleRadius.DegreesToPoint(iAngle, iDistance, new PointF(0.1f, 0.1f));
            if (OnValueChange != null) OnValueChange(_offset);
        }
        private void pnlAngle_AngleChanged(int iOldAngle, int iNewAngle)
        {
            if (iOldAngle == iNewAngle) return;
            dtTimer = DateTime.UtcNow.ToOADate();
            numAngle.Text = iNewAngle.ToString();
        }
        private void sliDistance_ValueChanged(Slider Sender, SliderEventArgs e)
        {
            dtTimer = DateTime.UtcNow.ToOADate();
            numDistance.Text = e.NewValue.ToString();
        }
        private void Nums_TextChanged(object sender, EventArgs e)
        {
            if (bSuspend) return;
            // Text out of range (an angle beyond ±360 or a distance outside 0 to 45) is dropped,
            // and _offset stays unchanged.
            if (numAngle.Value > 360 | numAngle.Value < -360) return;
            if (numDistance.Value > 45 | numDistance.Value < 0) return;
            dtTimer = DateTime.UtcNow.ToOADate();
            // Setting the slider and dial here can write back into the boxes through their change
            // handlers. The flag makes those nested calls return at once instead of recalculating.
            bSuspend = true;
            int iDistance = numDistance.GetValue();
            int iAngle = numAngle.GetValue();
            sliDistance.Value = iDistance;
            pnlAngle.Angle = iAngle;
            bSuspend = false;
            CalcPoint(iDistance, iAngle);
        }
    }
}

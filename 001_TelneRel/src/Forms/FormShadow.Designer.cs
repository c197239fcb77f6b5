using TelneRel.Controls;
using TelneRel.Forms;
using TelneRel.Forms.Controls;
using TelneRel.Forms.Controls.Slider;
using System.ComponentModel;
using System.Drawing;

namespace TelneRel.Forms
{
    partial class FormShadow
    {
        #region IContainer

        private IContainer components = null;

        #endregion

        #region Controls

        private KryptonAnglePanel pnlAngle;
        private KryptonBasicPanel pnlShadow;
        private NumericTextBox numDistance;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblDistance;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAngle;
        private NumericTextBox numAngle;
        private Slider sliDistance;

        #endregion

        #region Initialize

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.pnlAngle = new TelneRel.Controls.KryptonAnglePanel();
            this.pnlShadow = new TelneRel.Controls.KryptonBasicPanel();
            this.numDistance = new TelneRel.Forms.Controls.NumericTextBox();
            this.lblDistance = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblAngle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.numAngle = new TelneRel.Forms.Controls.NumericTextBox();
            this.sliDistance = new TelneRel.Forms.Controls.Slider.Slider();
            ((System.ComponentModel.ISupportInitialize)(this.pnlAngle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlShadow)).BeginInit();
            this.pnlShadow.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlAngle
            // 
            this.pnlAngle.Angle = 0;
            this.pnlAngle.BackColor = System.Drawing.Color.Transparent;
            this.pnlAngle.BorderWidth = 1;
            this.pnlAngle.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.pnlAngle.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;
            this.pnlAngle.IsBorderAlternative = false;
            this.pnlAngle.IsTextAlternative = false;
            this.pnlAngle.Location = new System.Drawing.Point(9, 12);
            this.pnlAngle.Name = "pnlAngle";
            this.pnlAngle.Size = new System.Drawing.Size(50, 50);
            this.pnlAngle.TabIndex = 0;
            this.pnlAngle.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.pnlAngle.TextValue = null;
            this.pnlAngle.AngleChanged += new TelneRel.Controls.KryptonAnglePanel.AngleChangedDelegate(this.pnlAngle_AngleChanged);
            // 
            // pnlShadow
            // 
            this.pnlShadow.BackColor = System.Drawing.Color.Transparent;
            this.pnlShadow.BorderWidth = 1;
            this.pnlShadow.Controls.Add(this.numDistance);
            this.pnlShadow.Controls.Add(this.lblDistance);
            this.pnlShadow.Controls.Add(this.lblAngle);
            this.pnlShadow.Controls.Add(this.numAngle);
            this.pnlShadow.Controls.Add(this.sliDistance);
            this.pnlShadow.Controls.Add(this.pnlAngle);
            this.pnlShadow.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlShadow.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.pnlShadow.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;
            this.pnlShadow.IsBorderAlternative = false;
            this.pnlShadow.IsTextAlternative = false;
            this.pnlShadow.Location = new System.Drawing.Point(0, 0);
            this.pnlShadow.Name = "pnlShadow";
            this.pnlShadow.Size = new System.Drawing.Size(158, 94);
            this.pnlShadow.TabIndex = 1;
            this.pnlShadow.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.pnlShadow.TextValue = null;
            // 
            // numDistance
            // 
            this.numDistance.Location = new System.Drawing.Point(116, 42);
            this.numDistance.Name = "numDistance";
            this.numDistance.Size = new System.Drawing.Size(34, 20);
            this.numDistance.TabIndex = 3;
            this.numDistance.Text = "0";
            this.numDistance.TextChanged += new System.EventHandler(this.Nums_TextChanged);
            // 
            // lblDistance
            // 
            this.lblDistance.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.SealedPanel;
            this.lblDistance.Location = new System.Drawing.Point(62, 42);
            this.lblDistance.Name = "lblDistance";
            this.lblDistance.Size = new System.Drawing.Size(57, 20);
            this.lblDistance.TabIndex = 5;
            this.lblDistance.Values.Text = "Distance";
            // 
            // lblAngle
            // 
            this.lblAngle.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.SealedPanel;
            this.lblAngle.Location = new System.Drawing.Point(62, 12);
            this.lblAngle.Name = "lblAngle";
            this.lblAngle.Size = new System.Drawing.Size(42, 20);
            this.lblAngle.TabIndex = 4;
            this.lblAngle.Values.Text = "Angle";
            // 
            // numAngle
            // 
            this.numAngle.Location = new System.Drawing.Point(116, 12);
            this.numAngle.Name = "numAngle";
            this.numAngle.Size = new System.Drawing.Size(34, 20);
            this.numAngle.TabIndex = 2;
            this.numAngle.Text = "0";
            this.numAngle.TextChanged += new System.EventHandler(this.Nums_TextChanged);
            // 
            // sliDistance
            // 
            this.sliDistance.BackColor = System.Drawing.Color.Transparent;
            this.sliDistance.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.sliDistance.HideTick = true;
            this.sliDistance.Location = new System.Drawing.Point(9, 68);
            this.sliDistance.Maximum = 43;
            this.sliDistance.Minimum = 0;
            this.sliDistance.MinimumSize = new System.Drawing.Size(16, 16);
            this.sliDistance.Name = "sliDistance";
            this.sliDistance.OnMovingValueChanges = true;
            this.sliDistance.Orientation = TelneRel.ENUM_ORIENTATION.Horizontal;
            this.sliDistance.Size = new System.Drawing.Size(141, 20);
            this.sliDistance.SmallChange = 1;
            this.sliDistance.TabIndex = 1;
            this.sliDistance.Value = 0;
            this.sliDistance.ValueChanged += new TelneRel.Forms.Controls.Slider.Slider.ValueChangedEventHandler(this.sliDistance_ValueChanged);
            // 
            // FormShadow
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(158, 94);
            this.ControlBox = false;
            this.Controls.Add(this.pnlShadow);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "FormShadow";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            ((System.ComponentModel.ISupportInitialize)(this.pnlAngle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pnlShadow)).EndInit();
            this.pnlShadow.ResumeLayout(false);
            this.pnlShadow.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
    }

}

using TelneRel.Controls;
using System.ComponentModel;
using System.Drawing;

namespace TelneRel.Forms
{
    partial class FormAngle
    {
        #region IContainer

        private IContainer components = null;

        #endregion

        #region Controls

        private KryptonAnglePanel pnlAngle;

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
            ((System.ComponentModel.ISupportInitialize)(this.pnlAngle)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlAngle
            // 
            this.pnlAngle.Angle = 0;
            this.pnlAngle.BackColor = System.Drawing.Color.Transparent;
            this.pnlAngle.BorderWidth = 1;
            this.pnlAngle.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlAngle.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.pnlAngle.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;
            this.pnlAngle.IsBorderAlternative = false;
            this.pnlAngle.IsTextAlternative = false;
            this.pnlAngle.Location = new System.Drawing.Point(0, 0);
            this.pnlAngle.Name = "pnlAngle";
            this.pnlAngle.Size = new System.Drawing.Size(50, 50);
            this.pnlAngle.TabIndex = 0;
            this.pnlAngle.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.pnlAngle.TextValue = null;
            this.pnlAngle.AngleChanged += new TelneRel.Controls.KryptonAnglePanel.AngleChangedDelegate(this.pnlAngle_AngleChanged);
            // 
            // FormAngle
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ControlBox = false;
            this.Controls.Add(this.pnlAngle);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "FormAngle";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            ((System.ComponentModel.ISupportInitialize)(this.pnlAngle)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion
    }

}

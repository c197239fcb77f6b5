using System.Drawing;
using System.Windows.Forms;

using TelneRel.Controls;

namespace TelneRel.Forms
{
    partial class FormContentAlignments
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.pnlAlignment = new TelneRel.Controls.KryptonAlignmentsPanel();
            ((System.ComponentModel.ISupportInitialize)(this.pnlAlignment)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlAlignment
            // 
            this.pnlAlignment.BackColor = System.Drawing.Color.Transparent;
            this.pnlAlignment.BorderWidth = 1;
            this.pnlAlignment.ContentAlignment = TelneRel.Controls.ContentAlignments.Auto;
            this.pnlAlignment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlAlignment.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.pnlAlignment.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;
            this.pnlAlignment.IsBorderAlternative = false;
            this.pnlAlignment.IsTextAlternative = false;
            this.pnlAlignment.Location = new System.Drawing.Point(0, 0);
            this.pnlAlignment.Name = "pnlAlignment";
            this.pnlAlignment.Size = new System.Drawing.Size(100, 120);
            this.pnlAlignment.TabIndex = 0;
            this.pnlAlignment.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.pnlAlignment.TextValue = null;
            this.pnlAlignment.OnAlignmentChanged += new TelneRel.Controls.KryptonAlignmentsPanel.OnAlignmentChangedEventHandler(this.pnlAlignment_OnAlignmentChanged);
            // 
            // FormContentAlignments
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(100, 120);
            this.ControlBox = false;
            this.Controls.Add(this.pnlAlignment);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "FormContentAlignments";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            ((System.ComponentModel.ISupportInitialize)(this.pnlAlignment)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private KryptonAlignmentsPanel pnlAlignment;
    }
}

namespace TelneRel.Controls.PolyWidget {
    partial class PolyWidget {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            this.pnlHeader = new TelneRel.Controls.PolyWidget.PWHeader();
            this.pnlDown = new TelneRel.Controls.PolyWidget.PWPanel();
            this.pnlUp = new TelneRel.Controls.PolyWidget.PWPanel();
            this.SuspendLayout();
            // 
            // pnlHeader
            // 
            this.pnlHeader.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlHeader.BackColor = System.Drawing.Color.Transparent;
            this.pnlHeader.HeaderText = "LABEL";
            this.pnlHeader.Location = new System.Drawing.Point(0, 64);
            this.pnlHeader.LowerText = "LOWER";
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Position = TelneRel.Controls.PolyWidget.PWEnums.HorizontalPosition.Left;
            this.pnlHeader.Size = new System.Drawing.Size(800, 49);
            this.pnlHeader.TabIndex = 0;
            this.pnlHeader.UpperText = "UPPER";
            // 
            // pnlDown
            // 
            this.pnlDown.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlDown.BackColor = System.Drawing.Color.Transparent;
            this.pnlDown.ButtonRows = 1;
            this.pnlDown.Location = new System.Drawing.Point(100, 113);
            this.pnlDown.MaxButtons = 8;
            this.pnlDown.MaxSpecialButtons = 1;
            this.pnlDown.Name = "pnlDown";
            this.pnlDown.Position = TelneRel.Controls.PolyWidget.PWEnums.VerticalPosition.Down;
            this.pnlDown.Size = new System.Drawing.Size(700, 64);
            this.pnlDown.TabIndex = 2;
            // 
            // pnlUp
            // 
            this.pnlUp.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlUp.BackColor = System.Drawing.Color.Transparent;
            this.pnlUp.ButtonRows = 1;
            this.pnlUp.Location = new System.Drawing.Point(100, 0);
            this.pnlUp.MaxButtons = 8;
            this.pnlUp.MaxSpecialButtons = 1;
            this.pnlUp.Name = "pnlUp";
            this.pnlUp.Position = TelneRel.Controls.PolyWidget.PWEnums.VerticalPosition.Up;
            this.pnlUp.Size = new System.Drawing.Size(700, 64);
            this.pnlUp.TabIndex = 1;
            // 
            // PolyWidget
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.pnlHeader);
            this.Controls.Add(this.pnlDown);
            this.Controls.Add(this.pnlUp);
            this.Name = "PolyWidget";
            this.Size = new System.Drawing.Size(800, 193);
            this.Load += new System.EventHandler(this.PolyWidget_Load);
            this.VisibleChanged += new System.EventHandler(this.PolyWidget_VisibleChanged);
            this.Resize += new System.EventHandler(this.PolyWidget_Resize);
            this.ResumeLayout(false);

        }

        private TelneRel.Controls.PolyWidget.PWPanel pnlDown;
        private TelneRel.Controls.PolyWidget.PWPanel pnlUp;
        private TelneRel.Controls.PolyWidget.PWHeader pnlHeader;
    }
}

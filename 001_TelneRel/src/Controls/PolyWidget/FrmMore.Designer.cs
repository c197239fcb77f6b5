namespace TelneRel.Controls.PolyWidget {
    partial class FrmMore {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) 
        {
            if (disposing && (components != null)) 
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            pnlItems = new System.Windows.Forms.Panel();
            picPreview = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)picPreview).BeginInit();
            SuspendLayout();
            // 
            // pnlItems
            // 
            pnlItems.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            pnlItems.AutoScroll = true;
            pnlItems.Location = new System.Drawing.Point(9, 12);
            pnlItems.Name = "pnlItems";
            pnlItems.Size = new System.Drawing.Size(289, 437);
            pnlItems.TabIndex = 0;
            // 
            // picPreview
            // 
            picPreview.BackColor = System.Drawing.SystemColors.Control;
            picPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            picPreview.Location = new System.Drawing.Point(304, 12);
            picPreview.Name = "picPreview";
            picPreview.Size = new System.Drawing.Size(320, 180);
            picPreview.TabIndex = 1;
            picPreview.TabStop = false;
            picPreview.Paint += new System.Windows.Forms.PaintEventHandler(picPreview_Paint);
            // 
            // FrmMore
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(634, 461);
            Controls.Add(picPreview);
            Controls.Add(pnlItems);
            DoubleBuffered = true;
            MaximizeBox = false;
            MaximumSize = new System.Drawing.Size(650, 1080);
            MinimizeBox = false;
            MinimumSize = new System.Drawing.Size(650, 39);
            Name = "FrmMore";
            StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            Load += new System.EventHandler(FrmMore_Load);
            ((System.ComponentModel.ISupportInitialize)picPreview).EndInit();
            ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Panel pnlItems;
        private System.Windows.Forms.PictureBox picPreview;
    }
}

namespace TelneRel.Forms
{
    partial class AboutForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AboutForm));
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.picTaltavio = new System.Windows.Forms.PictureBox();
            this.lblCopyright = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblEmailLabel = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblDate = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblVersion = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdLicenseAgreement = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lblApplicationTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblEmail = new ComponentFactory.Krypton.Toolkit.KryptonLinkLabel();
            this.pctIcon = new System.Windows.Forms.PictureBox();
            this.txtLegalNotes = new ComponentFactory.Krypton.Toolkit.KryptonRichTextBox();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picTaltavio)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctIcon)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.picTaltavio);
            this.pnlMain.Controls.Add(this.lblCopyright);
            this.pnlMain.Controls.Add(this.lblEmailLabel);
            this.pnlMain.Controls.Add(this.lblDate);
            this.pnlMain.Controls.Add(this.lblVersion);
            this.pnlMain.Controls.Add(this.cmdLicenseAgreement);
            this.pnlMain.Controls.Add(this.lblApplicationTitle);
            this.pnlMain.Controls.Add(this.lblEmail);
            this.pnlMain.Controls.Add(this.pctIcon);
            this.pnlMain.Controls.Add(this.txtLegalNotes);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(544, 276);
            this.pnlMain.TabIndex = 0;
            // 
            // picTaltavio
            // 
            this.picTaltavio.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.picTaltavio.BackColor = System.Drawing.Color.Transparent;
            this.picTaltavio.Image = global::TelneRel.Properties.Resources.about_logo;
            this.picTaltavio.Location = new System.Drawing.Point(449, 23);
            this.picTaltavio.Name = "picTaltavio";
            this.picTaltavio.Size = new System.Drawing.Size(83, 22);
            this.picTaltavio.TabIndex = 26;
            this.picTaltavio.TabStop = false;
            // 
            // lblCopyright
            // 
            this.lblCopyright.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblCopyright.Location = new System.Drawing.Point(83, 51);
            this.lblCopyright.Name = "lblCopyright";
            this.lblCopyright.Size = new System.Drawing.Size(156, 20);
            this.lblCopyright.TabIndex = 18;
            this.lblCopyright.Values.Text = "© {0} Northwind Broadcast s.r.l.";
            // 
            // lblEmailLabel
            // 
            this.lblEmailLabel.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblEmailLabel.Location = new System.Drawing.Point(12, 118);
            this.lblEmailLabel.Name = "lblEmailLabel";
            this.lblEmailLabel.Size = new System.Drawing.Size(42, 20);
            this.lblEmailLabel.TabIndex = 15;
            this.lblEmailLabel.Values.Text = "Email:";
            // 
            // lblDate
            // 
            this.lblDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblDate.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblDate.Location = new System.Drawing.Point(359, 77);
            this.lblDate.Name = "lblDate";
            this.lblDate.Size = new System.Drawing.Size(139, 20);
            this.lblDate.TabIndex = 12;
            this.lblDate.Values.Text = "dd/MM/yyyy HH:mm:ss";
            // 
            // lblVersion
            // 
            this.lblVersion.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblVersion.Location = new System.Drawing.Point(83, 77);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(69, 20);
            this.lblVersion.TabIndex = 13;
            this.lblVersion.Values.Text = "Release {0}";
            // 
            // cmdLicenseAgreement
            // 
            this.cmdLicenseAgreement.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdLicenseAgreement.Location = new System.Drawing.Point(359, 112);
            this.cmdLicenseAgreement.Name = "cmdLicenseAgreement";
            this.cmdLicenseAgreement.Size = new System.Drawing.Size(173, 26);
            this.cmdLicenseAgreement.TabIndex = 11;
            this.cmdLicenseAgreement.Values.Text = "License Agreement";
            this.cmdLicenseAgreement.Click += new System.EventHandler(this.cmdLicenseAgreement_Click);
            // 
            // lblApplicationTitle
            // 
            this.lblApplicationTitle.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblApplicationTitle.Location = new System.Drawing.Point(83, 12);
            this.lblApplicationTitle.Name = "lblApplicationTitle";
            this.lblApplicationTitle.Size = new System.Drawing.Size(189, 33);
            this.lblApplicationTitle.StateNormal.ShortText.Font = new System.Drawing.Font("Microsoft Sans Serif", 18F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblApplicationTitle.TabIndex = 10;
            this.lblApplicationTitle.Values.Text = "Application Title";
            // 
            // lblEmail
            // 
            this.lblEmail.Location = new System.Drawing.Point(83, 118);
            this.lblEmail.Name = "lblEmail";
            this.lblEmail.Size = new System.Drawing.Size(174, 20);
            this.lblEmail.TabIndex = 8;
            this.lblEmail.Values.Text = "support@northwind-broadcast.example";
            this.lblEmail.LinkClicked += new System.EventHandler(this.lblEmail_LinkClicked);
            // 
            // pctIcon
            // 
            this.pctIcon.BackColor = System.Drawing.Color.Transparent;
            this.pctIcon.Location = new System.Drawing.Point(12, 12);
            this.pctIcon.Name = "pctIcon";
            this.pctIcon.Size = new System.Drawing.Size(65, 65);
            this.pctIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctIcon.TabIndex = 7;
            this.pctIcon.TabStop = false;
            // 
            // txtLegalNotes
            // 
            this.txtLegalNotes.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.txtLegalNotes.Location = new System.Drawing.Point(12, 144);
            this.txtLegalNotes.Name = "txtLegalNotes";
            this.txtLegalNotes.ReadOnly = true;
            this.txtLegalNotes.Size = new System.Drawing.Size(520, 120);
            this.txtLegalNotes.TabIndex = 17;
            this.txtLegalNotes.Text = resources.GetString("txtLegalNotes.Text");
            this.txtLegalNotes.LinkClicked += new System.Windows.Forms.LinkClickedEventHandler(this.txtLegalNotes_LinkClicked);
            // 
            // AboutForm
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(544, 276);
            this.Controls.Add(this.pnlMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AboutForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "About";
            this.TextExtra = "by Northwind Broadcast";
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picTaltavio)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctIcon)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        internal ComponentFactory.Krypton.Toolkit.KryptonRichTextBox txtLegalNotes;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblEmailLabel;
        internal ComponentFactory.Krypton.Toolkit.KryptonLabel lblDate;
        internal ComponentFactory.Krypton.Toolkit.KryptonLabel lblVersion;
        internal ComponentFactory.Krypton.Toolkit.KryptonButton cmdLicenseAgreement;
        internal ComponentFactory.Krypton.Toolkit.KryptonLabel lblApplicationTitle;
        internal ComponentFactory.Krypton.Toolkit.KryptonLinkLabel lblEmail;
        internal System.Windows.Forms.PictureBox pctIcon;
        internal ComponentFactory.Krypton.Toolkit.KryptonLabel lblCopyright;
        private System.Windows.Forms.PictureBox picTaltavio;
    }
}

namespace SHSingleDumper
{
    partial class SingleDumperPanel
    {
        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblFileExtension;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtTargetDir;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTargetDir;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtFileExtension;
        private ComponentFactory.Krypton.Toolkit.ButtonSpecAny cmdTargetDir;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEncoding;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblEncoding;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAttention;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdTest;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblResult;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkDumpImage;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkDumpSender;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkCGFormat;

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

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.chkDumpImage = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.chkDumpSender = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cboEncoding = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lblEncoding = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtFileExtension = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblFileExtension = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtTargetDir = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.cmdTargetDir = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
            this.lblTargetDir = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.chkCGFormat = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEncoding)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.chkCGFormat);
            this.pnlMain.Controls.Add(this.chkDumpImage);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.chkDumpSender);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.cboEncoding);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.lblEncoding);
            this.pnlMain.Controls.Add(this.txtFileExtension);
            this.pnlMain.Controls.Add(this.lblFileExtension);
            this.pnlMain.Controls.Add(this.txtTargetDir);
            this.pnlMain.Controls.Add(this.lblTargetDir);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.HeaderSecondary;
            this.pnlMain.Size = new System.Drawing.Size(246, 322);
            this.pnlMain.TabIndex = 0;
            // 
            // chkDumpImage
            // 
            this.chkDumpImage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkDumpImage.Location = new System.Drawing.Point(13, 211);
            this.chkDumpImage.Name = "chkDumpImage";
            this.chkDumpImage.Size = new System.Drawing.Size(138, 29);
            this.chkDumpImage.TabIndex = 33;
            this.chkDumpImage.Values.Text = "Dump image";
            // 
            // lblTitle
            // 
            this.lblTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTitle.AutoSize = false;
            this.lblTitle.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblTitle.Location = new System.Drawing.Point(3, 3);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(240, 29);
            this.lblTitle.StateCommon.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblTitle.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblTitle.TabIndex = 29;
            this.lblTitle.Values.Text = "";
            // 
            // chkDumpSender
            // 
            this.chkDumpSender.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkDumpSender.Location = new System.Drawing.Point(13, 180);
            this.chkDumpSender.Name = "chkDumpSender";
            this.chkDumpSender.Size = new System.Drawing.Size(262, 29);
            this.chkDumpSender.TabIndex = 32;
            this.chkDumpSender.Values.Text = "Add sender to the message";
            // 
            // lblResult
            // 
            this.lblResult.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblResult.Location = new System.Drawing.Point(3, 290);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(240, 29);
            this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 28;
            this.lblResult.Values.Text = "";
            // 
            // cboEncoding
            // 
            this.cboEncoding.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.cboEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEncoding.DropDownWidth = 154;
            this.cboEncoding.Location = new System.Drawing.Point(157, 124);
            this.cboEncoding.Name = "cboEncoding";
            this.cboEncoding.Size = new System.Drawing.Size(75, 21);
            this.cboEncoding.TabIndex = 7;
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.ItalicControl;
            this.lblAttention.Location = new System.Drawing.Point(13, 238);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 11;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(63, 263);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new System.Drawing.Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 10;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new System.EventHandler(this.cmdTest_Click);
            // 
            // lblEncoding
            // 
            this.lblEncoding.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblEncoding.Location = new System.Drawing.Point(13, 122);
            this.lblEncoding.Name = "lblEncoding";
            this.lblEncoding.Size = new System.Drawing.Size(93, 29);
            this.lblEncoding.TabIndex = 8;
            this.lblEncoding.Values.Text = "Encoding";
            // 
            // txtFileExtension
            // 
            this.txtFileExtension.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFileExtension.Location = new System.Drawing.Point(157, 97);
            this.txtFileExtension.Name = "txtFileExtension";
            this.txtFileExtension.Size = new System.Drawing.Size(75, 20);
            this.txtFileExtension.TabIndex = 2;
            // 
            // lblFileExtension
            // 
            this.lblFileExtension.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblFileExtension.Location = new System.Drawing.Point(13, 94);
            this.lblFileExtension.Name = "lblFileExtension";
            this.lblFileExtension.Size = new System.Drawing.Size(109, 29);
            this.lblFileExtension.TabIndex = 6;
            this.lblFileExtension.Values.ExtraText = "*";
            this.lblFileExtension.Values.Text = "Extension";
            // 
            // txtTargetDir
            // 
            this.txtTargetDir.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtTargetDir.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecAny[] {
            this.cmdTargetDir});
            this.txtTargetDir.Location = new System.Drawing.Point(157, 69);
            this.txtTargetDir.Name = "txtTargetDir";
            this.txtTargetDir.Size = new System.Drawing.Size(75, 20);
            this.txtTargetDir.TabIndex = 1;
            // 
            // cmdTargetDir
            // 
            this.cmdTargetDir.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.LowProfile;
            this.cmdTargetDir.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.FormRestore;
            this.cmdTargetDir.UniqueName = "277B3F43E5854D14689022B46BBE9F88";
            this.cmdTargetDir.Click += new System.EventHandler(this.cmdTargetDir_Click);
            // 
            // lblTargetDir
            // 
            this.lblTargetDir.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblTargetDir.Location = new System.Drawing.Point(13, 66);
            this.lblTargetDir.Name = "lblTargetDir";
            this.lblTargetDir.Size = new System.Drawing.Size(80, 29);
            this.lblTargetDir.TabIndex = 2;
            this.lblTargetDir.Values.ExtraText = "*";
            this.lblTargetDir.Values.Text = "Folder";
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(157, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(75, 20);
            this.txtName.TabIndex = 0;
            // 
            // lblName
            // 
            this.lblName.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblName.Location = new System.Drawing.Point(13, 38);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(138, 29);
            this.lblName.TabIndex = 0;
            this.lblName.Values.ExtraText = "*";
            this.lblName.Values.Text = "Target Name";
            // 
            // chkCGFormat
            // 
            this.chkCGFormat.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkCGFormat.Location = new System.Drawing.Point(13, 149);
            this.chkCGFormat.Name = "chkCGFormat";
            this.chkCGFormat.Size = new System.Drawing.Size(115, 29);
            this.chkCGFormat.TabIndex = 36;
            this.chkCGFormat.Values.Text = "CG format";
            // 
            // SingleDumperPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "SingleDumperPanel";
            this.Size = new System.Drawing.Size(246, 322);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEncoding)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}

namespace SHEmail {
    partial class EmailPanel {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent() {
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.cboEnumScale = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.nudLastDays = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblLastDays = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.chkHideBody = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideSender = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideImage = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkSSL = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.nudPort = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblPort = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtHost = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.cboEnumAnchor = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cmdAvatar = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudMaxPost = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblMaxPost = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudInterval = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblInterval = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblHost = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtPassword = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblPassword = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtUsername = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblUsername = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.chkMergeImages = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.cboEnumScale);
            this.pnlMain.Controls.Add(this.nudLastDays);
            this.pnlMain.Controls.Add(this.lblLastDays);
            this.pnlMain.Controls.Add(this.chkHideBody);
            this.pnlMain.Controls.Add(this.chkHideSender);
            this.pnlMain.Controls.Add(this.chkHideImage);
            this.pnlMain.Controls.Add(this.chkSSL);
            this.pnlMain.Controls.Add(this.nudPort);
            this.pnlMain.Controls.Add(this.lblPort);
            this.pnlMain.Controls.Add(this.txtHost);
            this.pnlMain.Controls.Add(this.cboEnumAnchor);
            this.pnlMain.Controls.Add(this.cmdAvatar);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Controls.Add(this.nudMaxPost);
            this.pnlMain.Controls.Add(this.lblMaxPost);
            this.pnlMain.Controls.Add(this.nudInterval);
            this.pnlMain.Controls.Add(this.lblInterval);
            this.pnlMain.Controls.Add(this.lblHost);
            this.pnlMain.Controls.Add(this.txtPassword);
            this.pnlMain.Controls.Add(this.lblPassword);
            this.pnlMain.Controls.Add(this.txtUsername);
            this.pnlMain.Controls.Add(this.lblUsername);
            this.pnlMain.Controls.Add(this.chkMergeImages);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate;
            this.pnlMain.Size = new System.Drawing.Size(550, 414);
            this.pnlMain.TabIndex = 0;
            // 
            // cboEnumScale
            // 
            this.cboEnumScale.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboEnumScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumScale.DropDownWidth = 154;
            this.cboEnumScale.Location = new System.Drawing.Point(489, 306);
            this.cboEnumScale.Name = "cboEnumScale";
            this.cboEnumScale.Size = new System.Drawing.Size(47, 21);
            this.cboEnumScale.TabIndex = 55;
            // 
            // nudLastDays
            // 
            this.nudLastDays.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nudLastDays.Increment = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudLastDays.Location = new System.Drawing.Point(190, 181);
            this.nudLastDays.Maximum = new decimal(new int[] {
            30,
            0,
            0,
            0});
            this.nudLastDays.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudLastDays.Name = "nudLastDays";
            this.nudLastDays.Size = new System.Drawing.Size(346, 22);
            this.nudLastDays.TabIndex = 51;
            this.nudLastDays.Value = new decimal(new int[] {
            7,
            0,
            0,
            0});
            // 
            // lblLastDays
            // 
            this.lblLastDays.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblLastDays.Location = new System.Drawing.Point(13, 177);
            this.lblLastDays.Name = "lblLastDays";
            this.lblLastDays.Size = new System.Drawing.Size(92, 29);
            this.lblLastDays.TabIndex = 52;
            this.lblLastDays.Values.Text = "Last days";
            // 
            // chkHideBody
            // 
            this.chkHideBody.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideBody.Location = new System.Drawing.Point(343, 268);
            this.chkHideBody.Name = "chkHideBody";
            this.chkHideBody.Size = new System.Drawing.Size(116, 29);
            this.chkHideBody.TabIndex = 50;
            this.chkHideBody.Values.Text = "Hide body";
            // 
            // chkHideSender
            // 
            this.chkHideSender.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideSender.Location = new System.Drawing.Point(172, 268);
            this.chkHideSender.Name = "chkHideSender";
            this.chkHideSender.Size = new System.Drawing.Size(130, 29);
            this.chkHideSender.TabIndex = 49;
            this.chkHideSender.Values.Text = "Hide sender";
            // 
            // chkHideImage
            // 
            this.chkHideImage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideImage.Location = new System.Drawing.Point(13, 268);
            this.chkHideImage.Name = "chkHideImage";
            this.chkHideImage.Size = new System.Drawing.Size(125, 29);
            this.chkHideImage.TabIndex = 48;
            this.chkHideImage.Values.Text = "Hide image";
            // 
            // chkSSL
            // 
            this.chkSSL.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.chkSSL.AutoSize = false;
            this.chkSSL.Checked = true;
            this.chkSSL.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkSSL.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkSSL.Location = new System.Drawing.Point(413, 146);
            this.chkSSL.Name = "chkSSL";
            this.chkSSL.Size = new System.Drawing.Size(123, 29);
            this.chkSSL.TabIndex = 5;
            this.chkSSL.Values.Text = "SSL";
            // 
            // nudPort
            // 
            this.nudPort.Increment = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudPort.Location = new System.Drawing.Point(190, 151);
            this.nudPort.Maximum = new decimal(new int[] {
            2000,
            0,
            0,
            0});
            this.nudPort.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.nudPort.Name = "nudPort";
            this.nudPort.Size = new System.Drawing.Size(217, 22);
            this.nudPort.TabIndex = 4;
            this.nudPort.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
            // 
            // lblPort
            // 
            this.lblPort.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblPort.Location = new System.Drawing.Point(13, 148);
            this.lblPort.Name = "lblPort";
            this.lblPort.Size = new System.Drawing.Size(62, 29);
            this.lblPort.TabIndex = 47;
            this.lblPort.Values.ExtraText = "*";
            this.lblPort.Values.Text = "Port";
            // 
            // txtHost
            // 
            this.txtHost.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtHost.Location = new System.Drawing.Point(190, 124);
            this.txtHost.Name = "txtHost";
            this.txtHost.Size = new System.Drawing.Size(346, 20);
            this.txtHost.TabIndex = 3;
            // 
            // cboEnumAnchor
            // 
            this.cboEnumAnchor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumAnchor.DropDownWidth = 154;
            this.cboEnumAnchor.Location = new System.Drawing.Point(343, 306);
            this.cboEnumAnchor.Name = "cboEnumAnchor";
            this.cboEnumAnchor.Size = new System.Drawing.Size(143, 21);
            this.cboEnumAnchor.TabIndex = 9;
            // 
            // cmdAvatar
            // 
            this.cmdAvatar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdAvatar.Location = new System.Drawing.Point(511, 38);
            this.cmdAvatar.Name = "cmdAvatar";
            this.cmdAvatar.Size = new System.Drawing.Size(25, 25);
            this.cmdAvatar.TabIndex = 8;
            this.cmdAvatar.Values.Text = "";
            this.cmdAvatar.Click += new System.EventHandler(this.cmdAvatar_Click);
            // 
            // lblTitle
            // 
            this.lblTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTitle.AutoSize = false;
            this.lblTitle.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblTitle.Location = new System.Drawing.Point(3, 3);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(544, 29);
            this.lblTitle.StateCommon.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblTitle.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblTitle.TabIndex = 28;
            this.lblTitle.Values.Text = "";
            // 
            // lblResult
            // 
            this.lblResult.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblResult.Location = new System.Drawing.Point(3, 382);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(544, 29);
            this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 27;
            this.lblResult.Values.Text = "";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblAttention.Location = new System.Drawing.Point(13, 335);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 26;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(215, 356);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new System.Drawing.Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 10;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new System.EventHandler(this.cmdTest_Click);
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(190, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(315, 20);
            this.txtName.TabIndex = 0;
            // 
            // lblName
            // 
            this.lblName.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblName.Location = new System.Drawing.Point(13, 38);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(140, 29);
            this.lblName.TabIndex = 14;
            this.lblName.Values.ExtraText = "*";
            this.lblName.Values.Text = "Source Name";
            // 
            // nudMaxPost
            // 
            this.nudMaxPost.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nudMaxPost.Increment = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudMaxPost.Location = new System.Drawing.Point(190, 240);
            this.nudMaxPost.Maximum = new decimal(new int[] {
            2000,
            0,
            0,
            0});
            this.nudMaxPost.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.nudMaxPost.Name = "nudMaxPost";
            this.nudMaxPost.Size = new System.Drawing.Size(346, 22);
            this.nudMaxPost.TabIndex = 7;
            this.nudMaxPost.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
            // 
            // lblMaxPost
            // 
            this.lblMaxPost.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblMaxPost.Location = new System.Drawing.Point(13, 235);
            this.lblMaxPost.Name = "lblMaxPost";
            this.lblMaxPost.Size = new System.Drawing.Size(57, 29);
            this.lblMaxPost.TabIndex = 9;
            this.lblMaxPost.Values.Text = "Limit";
            // 
            // nudInterval
            // 
            this.nudInterval.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nudInterval.Increment = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudInterval.Location = new System.Drawing.Point(190, 211);
            this.nudInterval.Maximum = new decimal(new int[] {
            86400,
            0,
            0,
            0});
            this.nudInterval.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.nudInterval.Name = "nudInterval";
            this.nudInterval.Size = new System.Drawing.Size(346, 22);
            this.nudInterval.TabIndex = 6;
            this.nudInterval.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
            // 
            // lblInterval
            // 
            this.lblInterval.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblInterval.Location = new System.Drawing.Point(13, 207);
            this.lblInterval.Name = "lblInterval";
            this.lblInterval.Size = new System.Drawing.Size(153, 29);
            this.lblInterval.TabIndex = 6;
            this.lblInterval.Values.Text = "Refresh seconds";
            // 
            // lblHost
            // 
            this.lblHost.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblHost.Location = new System.Drawing.Point(13, 121);
            this.lblHost.Name = "lblHost";
            this.lblHost.Size = new System.Drawing.Size(119, 29);
            this.lblHost.TabIndex = 4;
            this.lblHost.Values.ExtraText = "*";
            this.lblHost.Values.Text = "IMAP Host";
            // 
            // txtPassword
            // 
            this.txtPassword.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPassword.Location = new System.Drawing.Point(190, 97);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.PasswordChar = '*';
            this.txtPassword.Size = new System.Drawing.Size(346, 20);
            this.txtPassword.TabIndex = 2;
            // 
            // lblPassword
            // 
            this.lblPassword.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblPassword.Location = new System.Drawing.Point(13, 93);
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Size = new System.Drawing.Size(107, 29);
            this.lblPassword.TabIndex = 2;
            this.lblPassword.Values.ExtraText = "*";
            this.lblPassword.Values.Text = "Password";
            // 
            // txtUsername
            // 
            this.txtUsername.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtUsername.Location = new System.Drawing.Point(190, 69);
            this.txtUsername.Name = "txtUsername";
            this.txtUsername.Size = new System.Drawing.Size(346, 20);
            this.txtUsername.TabIndex = 1;
            // 
            // lblUsername
            // 
            this.lblUsername.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblUsername.Location = new System.Drawing.Point(13, 65);
            this.lblUsername.Name = "lblUsername";
            this.lblUsername.Size = new System.Drawing.Size(112, 29);
            this.lblUsername.TabIndex = 0;
            this.lblUsername.Values.ExtraText = "*";
            this.lblUsername.Values.Text = "Username";
            // 
            // chkMergeImages
            // 
            this.chkMergeImages.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkMergeImages.Location = new System.Drawing.Point(13, 300);
            this.chkMergeImages.Name = "chkMergeImages";
            this.chkMergeImages.Size = new System.Drawing.Size(324, 29);
            this.chkMergeImages.TabIndex = 43;
            this.chkMergeImages.Values.Text = "Merge avatar with message image";
            // 
            // EmailPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "EmailPanel";
            this.Size = new System.Drawing.Size(550, 414);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudInterval;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblInterval;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblHost;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtPassword;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblPassword;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtUsername;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblUsername;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblMaxPost;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudMaxPost;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblResult;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAttention;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdTest;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdAvatar;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkMergeImages;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumAnchor;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtHost;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudPort;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblPort;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkSSL;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideBody;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideSender;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideImage;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudLastDays;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblLastDays;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumScale;
    }
}

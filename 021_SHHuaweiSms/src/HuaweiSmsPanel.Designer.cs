namespace SHHuaweiSms
{
    partial class HuaweiSmsPanel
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.chkHidePhoneNumber = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkSmsDelete = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.cboEnumScale = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.chkHideBody = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideSender = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideImage = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.cboEnumAnchor = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cmdAvatar = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.txtIpAddress = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblIpAddress = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudMaxPost = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblMaxPost = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudInterval = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblInterval = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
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
            this.pnlMain.Controls.Add(this.chkHidePhoneNumber);
            this.pnlMain.Controls.Add(this.chkSmsDelete);
            this.pnlMain.Controls.Add(this.cboEnumScale);
            this.pnlMain.Controls.Add(this.chkHideBody);
            this.pnlMain.Controls.Add(this.chkHideSender);
            this.pnlMain.Controls.Add(this.chkHideImage);
            this.pnlMain.Controls.Add(this.cboEnumAnchor);
            this.pnlMain.Controls.Add(this.cmdAvatar);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.txtIpAddress);
            this.pnlMain.Controls.Add(this.lblIpAddress);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Controls.Add(this.nudMaxPost);
            this.pnlMain.Controls.Add(this.lblMaxPost);
            this.pnlMain.Controls.Add(this.nudInterval);
            this.pnlMain.Controls.Add(this.lblInterval);
            this.pnlMain.Controls.Add(this.txtPassword);
            this.pnlMain.Controls.Add(this.lblPassword);
            this.pnlMain.Controls.Add(this.txtUsername);
            this.pnlMain.Controls.Add(this.lblUsername);
            this.pnlMain.Controls.Add(this.chkMergeImages);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = (ComponentFactory.Krypton.Toolkit.PaletteBackStyle)58;
            this.pnlMain.Size = new System.Drawing.Size(550, 369);
            this.pnlMain.TabIndex = 0;
            // 
            // chkHidePhoneNumber
            // 
            this.chkHidePhoneNumber.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHidePhoneNumber.Location = new System.Drawing.Point(231, 206);
            this.chkHidePhoneNumber.Name = "chkHidePhoneNumber";
            this.chkHidePhoneNumber.Size = new System.Drawing.Size(200, 29);
            this.chkHidePhoneNumber.TabIndex = 7;
            this.chkHidePhoneNumber.Values.Text = "Hide phone number";
            // 
            // chkSmsDelete
            // 
            this.chkSmsDelete.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkSmsDelete.Location = new System.Drawing.Point(13, 206);
            this.chkSmsDelete.Name = "chkSmsDelete";
            this.chkSmsDelete.Size = new System.Drawing.Size(212, 29);
            this.chkSmsDelete.TabIndex = 6;
            this.chkSmsDelete.Values.Text = "Delete SMS from SIM";
            // 
            // cboEnumScale
            // 
            this.cboEnumScale.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboEnumScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumScale.DropDownWidth = 154;
            this.cboEnumScale.Location = new System.Drawing.Point(489, 274);
            this.cboEnumScale.Name = "cboEnumScale";
            this.cboEnumScale.Size = new System.Drawing.Size(47, 21);
            this.cboEnumScale.TabIndex = 13;
            // 
            // chkHideBody
            // 
            this.chkHideBody.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideBody.Location = new System.Drawing.Point(343, 237);
            this.chkHideBody.Name = "chkHideBody";
            this.chkHideBody.Size = new System.Drawing.Size(116, 29);
            this.chkHideBody.TabIndex = 10;
            this.chkHideBody.Values.Text = "Hide body";
            // 
            // chkHideSender
            // 
            this.chkHideSender.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideSender.Location = new System.Drawing.Point(172, 237);
            this.chkHideSender.Name = "chkHideSender";
            this.chkHideSender.Size = new System.Drawing.Size(130, 29);
            this.chkHideSender.TabIndex = 9;
            this.chkHideSender.Values.Text = "Hide sender";
            // 
            // chkHideImage
            // 
            this.chkHideImage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideImage.Location = new System.Drawing.Point(13, 237);
            this.chkHideImage.Name = "chkHideImage";
            this.chkHideImage.Size = new System.Drawing.Size(125, 29);
            this.chkHideImage.TabIndex = 8;
            this.chkHideImage.Values.Text = "Hide image";
            // 
            // cboEnumAnchor
            // 
            this.cboEnumAnchor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumAnchor.DropDownWidth = 154;
            this.cboEnumAnchor.Location = new System.Drawing.Point(343, 274);
            this.cboEnumAnchor.Name = "cboEnumAnchor";
            this.cboEnumAnchor.Size = new System.Drawing.Size(143, 21);
            this.cboEnumAnchor.TabIndex = 12;
            // 
            // cmdAvatar
            // 
            this.cmdAvatar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdAvatar.Location = new System.Drawing.Point(511, 38);
            this.cmdAvatar.Name = "cmdAvatar";
            this.cmdAvatar.Size = new System.Drawing.Size(25, 25);
            this.cmdAvatar.TabIndex = 15;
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
            this.lblTitle.TabIndex = 31;
            this.lblTitle.Values.Text = "";
            // 
            // lblResult
            // 
            this.lblResult.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblResult.Location = new System.Drawing.Point(3, 337);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(544, 29);
            this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 30;
            this.lblResult.Values.Text = "";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.BoldPanel;
            this.lblAttention.Location = new System.Drawing.Point(13, 295);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 29;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(215, 312);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new System.Drawing.Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 14;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new System.EventHandler(this.cmdTest_Click);
            // 
            // txtIpAddress
            // 
            this.txtIpAddress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtIpAddress.Location = new System.Drawing.Point(190, 125);
            this.txtIpAddress.Name = "txtIpAddress";
            this.txtIpAddress.Size = new System.Drawing.Size(346, 20);
            this.txtIpAddress.TabIndex = 3;
            // 
            // lblIpAddress
            // 
            this.lblIpAddress.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblIpAddress.Location = new System.Drawing.Point(13, 119);
            this.lblIpAddress.Name = "lblIpAddress";
            this.lblIpAddress.Size = new System.Drawing.Size(117, 29);
            this.lblIpAddress.TabIndex = 16;
            this.lblIpAddress.Values.ExtraText = "*";
            this.lblIpAddress.Values.Text = "IP Address";
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(190, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(315, 20);
            this.txtName.TabIndex = 1;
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
            this.nudMaxPost.Location = new System.Drawing.Point(190, 182);
            this.nudMaxPost.Maximum = new decimal(new int[] {
            50,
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
            this.nudMaxPost.TabIndex = 5;
            this.nudMaxPost.Value = new decimal(new int[] {
            50,
            0,
            0,
            0});
            this.nudMaxPost.Visible = false;
            // 
            // lblMaxPost
            // 
            this.lblMaxPost.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblMaxPost.Location = new System.Drawing.Point(13, 177);
            this.lblMaxPost.Name = "lblMaxPost";
            this.lblMaxPost.Size = new System.Drawing.Size(102, 29);
            this.lblMaxPost.TabIndex = 9;
            this.lblMaxPost.Values.Text = "Max posts";
            this.lblMaxPost.Visible = false;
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
            this.nudInterval.Location = new System.Drawing.Point(190, 153);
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
            this.nudInterval.TabIndex = 4;
            this.nudInterval.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
            // 
            // lblInterval
            // 
            this.lblInterval.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblInterval.Location = new System.Drawing.Point(13, 149);
            this.lblInterval.Name = "lblInterval";
            this.lblInterval.Size = new System.Drawing.Size(153, 29);
            this.lblInterval.TabIndex = 6;
            this.lblInterval.Values.Text = "Refresh seconds";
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
            this.chkMergeImages.Location = new System.Drawing.Point(13, 268);
            this.chkMergeImages.Name = "chkMergeImages";
            this.chkMergeImages.Size = new System.Drawing.Size(324, 29);
            this.chkMergeImages.TabIndex = 11;
            this.chkMergeImages.Values.Text = "Merge avatar with message image";
            // 
            // HuaweiSmsPanel
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "HuaweiSmsPanel";
            this.Size = new System.Drawing.Size(550, 369);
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
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtPassword;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblPassword;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtUsername;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblUsername;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblMaxPost;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudMaxPost;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtIpAddress;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblIpAddress;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAttention;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdTest;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblResult;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdAvatar;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkMergeImages;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumAnchor;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideBody;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideSender;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideImage;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumScale;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHidePhoneNumber;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkSmsDelete;
    }
}

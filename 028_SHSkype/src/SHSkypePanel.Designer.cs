namespace SHSkype
{
    partial class SHSkypePanel
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True if managed resources should be disposed.</param>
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
            this.cboEnumScale = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.txtPassword = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblPassword = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtEmail = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblEmail = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.chkHideBody = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideSender = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideImage = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.cboEnumAnchor = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.lblSSH = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdAvatar = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudMaxPost = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.nudLastDays = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblMaxPost = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudInterval = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblInterval = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblLastDays = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtPath = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblPath = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtIpAddress = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblIpAddress = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.chkMergeImages = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.cboEnumScale);
            this.pnlMain.Controls.Add(this.txtPassword);
            this.pnlMain.Controls.Add(this.lblPassword);
            this.pnlMain.Controls.Add(this.txtEmail);
            this.pnlMain.Controls.Add(this.lblEmail);
            this.pnlMain.Controls.Add(this.chkHideBody);
            this.pnlMain.Controls.Add(this.chkHideSender);
            this.pnlMain.Controls.Add(this.chkHideImage);
            this.pnlMain.Controls.Add(this.cboEnumAnchor);
            this.pnlMain.Controls.Add(this.lblSSH);
            this.pnlMain.Controls.Add(this.cmdAvatar);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Controls.Add(this.nudMaxPost);
            this.pnlMain.Controls.Add(this.nudLastDays);
            this.pnlMain.Controls.Add(this.lblMaxPost);
            this.pnlMain.Controls.Add(this.nudInterval);
            this.pnlMain.Controls.Add(this.lblInterval);
            this.pnlMain.Controls.Add(this.lblLastDays);
            this.pnlMain.Controls.Add(this.txtPath);
            this.pnlMain.Controls.Add(this.lblPath);
            this.pnlMain.Controls.Add(this.txtIpAddress);
            this.pnlMain.Controls.Add(this.lblIpAddress);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.chkMergeImages);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate;
            this.pnlMain.Size = new System.Drawing.Size(550, 456);
            this.pnlMain.TabIndex = 0;
            // 
            // cboEnumScale
            // 
            this.cboEnumScale.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboEnumScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumScale.DropDownWidth = 154;
            this.cboEnumScale.Location = new System.Drawing.Point(489, 322);
            this.cboEnumScale.Name = "cboEnumScale";
            this.cboEnumScale.Size = new System.Drawing.Size(47, 21);
            this.cboEnumScale.TabIndex = 64;
            // 
            // txtPassword
            // 
            this.txtPassword.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPassword.Location = new System.Drawing.Point(196, 147);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.PasswordChar = '*';
            this.txtPassword.Size = new System.Drawing.Size(340, 20);
            this.txtPassword.TabIndex = 56;
            // 
            // lblPassword
            // 
            this.lblPassword.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblPassword.Location = new System.Drawing.Point(13, 147);
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Size = new System.Drawing.Size(107, 29);
            this.lblPassword.TabIndex = 57;
            this.lblPassword.Values.ExtraText = "*";
            this.lblPassword.Values.Text = "Password";
            // 
            // txtEmail
            // 
            this.txtEmail.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtEmail.Location = new System.Drawing.Point(196, 121);
            this.txtEmail.Name = "txtEmail";
            this.txtEmail.Size = new System.Drawing.Size(340, 20);
            this.txtEmail.TabIndex = 55;
            // 
            // lblEmail
            // 
            this.lblEmail.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblEmail.Location = new System.Drawing.Point(13, 121);
            this.lblEmail.Name = "lblEmail";
            this.lblEmail.Size = new System.Drawing.Size(112, 29);
            this.lblEmail.TabIndex = 54;
            this.lblEmail.Values.ExtraText = "*";
            this.lblEmail.Values.Text = "Username";
            // 
            // chkHideBody
            // 
            this.chkHideBody.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideBody.Location = new System.Drawing.Point(343, 286);
            this.chkHideBody.Name = "chkHideBody";
            this.chkHideBody.Size = new System.Drawing.Size(116, 29);
            this.chkHideBody.TabIndex = 53;
            this.chkHideBody.Values.Text = "Hide body";
            // 
            // chkHideSender
            // 
            this.chkHideSender.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideSender.Location = new System.Drawing.Point(172, 286);
            this.chkHideSender.Name = "chkHideSender";
            this.chkHideSender.Size = new System.Drawing.Size(130, 29);
            this.chkHideSender.TabIndex = 52;
            this.chkHideSender.Values.Text = "Hide sender";
            // 
            // chkHideImage
            // 
            this.chkHideImage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideImage.Location = new System.Drawing.Point(13, 286);
            this.chkHideImage.Name = "chkHideImage";
            this.chkHideImage.Size = new System.Drawing.Size(125, 29);
            this.chkHideImage.TabIndex = 51;
            this.chkHideImage.Values.Text = "Hide image";
            // 
            // cboEnumAnchor
            // 
            this.cboEnumAnchor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumAnchor.DropDownWidth = 154;
            this.cboEnumAnchor.Location = new System.Drawing.Point(343, 322);
            this.cboEnumAnchor.Name = "cboEnumAnchor";
            this.cboEnumAnchor.Size = new System.Drawing.Size(143, 21);
            this.cboEnumAnchor.TabIndex = 41;
            // 
            // lblSSH
            // 
            this.lblSSH.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblSSH.Location = new System.Drawing.Point(13, 364);
            this.lblSSH.Name = "lblSSH";
            this.lblSSH.Size = new System.Drawing.Size(462, 20);
            this.lblSSH.TabIndex = 35;
            this.lblSSH.Values.Text = "** consider to use a rootable device for the permissions to access to the file system";
            // 
            // cmdAvatar
            // 
            this.cmdAvatar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdAvatar.Location = new System.Drawing.Point(511, 38);
            this.cmdAvatar.Name = "cmdAvatar";
            this.cmdAvatar.Size = new System.Drawing.Size(25, 25);
            this.cmdAvatar.TabIndex = 31;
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
            this.lblTitle.TabIndex = 29;
            this.lblTitle.Values.Text = "";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(215, 398);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new System.Drawing.Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 19;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new System.EventHandler(this.cmdTest_Click);
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(196, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(309, 20);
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
            this.nudMaxPost.Location = new System.Drawing.Point(196, 232);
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
            this.nudMaxPost.Size = new System.Drawing.Size(340, 22);
            this.nudMaxPost.TabIndex = 5;
            this.nudMaxPost.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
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
            this.nudLastDays.Location = new System.Drawing.Point(196, 174);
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
            this.nudLastDays.Size = new System.Drawing.Size(340, 22);
            this.nudLastDays.TabIndex = 3;
            this.nudLastDays.Value = new decimal(new int[] {
            7,
            0,
            0,
            0});
            // 
            // lblMaxPost
            // 
            this.lblMaxPost.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblMaxPost.Location = new System.Drawing.Point(13, 227);
            this.lblMaxPost.Name = "lblMaxPost";
            this.lblMaxPost.Size = new System.Drawing.Size(102, 29);
            this.lblMaxPost.TabIndex = 9;
            this.lblMaxPost.Values.Text = "Max posts";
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
            this.nudInterval.Location = new System.Drawing.Point(196, 203);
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
            this.nudInterval.Size = new System.Drawing.Size(340, 22);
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
            this.lblInterval.Location = new System.Drawing.Point(13, 201);
            this.lblInterval.Name = "lblInterval";
            this.lblInterval.Size = new System.Drawing.Size(153, 29);
            this.lblInterval.TabIndex = 6;
            this.lblInterval.Values.Text = "Refresh seconds";
            // 
            // lblLastDays
            // 
            this.lblLastDays.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblLastDays.Location = new System.Drawing.Point(13, 174);
            this.lblLastDays.Name = "lblLastDays";
            this.lblLastDays.Size = new System.Drawing.Size(92, 29);
            this.lblLastDays.TabIndex = 4;
            this.lblLastDays.Values.Text = "Last days";
            // 
            // txtPath
            // 
            this.txtPath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPath.Location = new System.Drawing.Point(196, 94);
            this.txtPath.Name = "txtPath";
            this.txtPath.Size = new System.Drawing.Size(340, 20);
            this.txtPath.TabIndex = 2;
            // 
            // lblPath
            // 
            this.lblPath.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblPath.Location = new System.Drawing.Point(13, 92);
            this.lblPath.Name = "lblPath";
            this.lblPath.Size = new System.Drawing.Size(96, 29);
            this.lblPath.TabIndex = 2;
            this.lblPath.Values.ExtraText = "* **";
            this.lblPath.Values.Text = "Folder";
            // 
            // txtIpAddress
            // 
            this.txtIpAddress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtIpAddress.Location = new System.Drawing.Point(196, 68);
            this.txtIpAddress.Name = "txtIpAddress";
            this.txtIpAddress.Size = new System.Drawing.Size(340, 20);
            this.txtIpAddress.TabIndex = 1;
            // 
            // lblIpAddress
            // 
            this.lblIpAddress.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblIpAddress.Location = new System.Drawing.Point(13, 64);
            this.lblIpAddress.Name = "lblIpAddress";
            this.lblIpAddress.Size = new System.Drawing.Size(102, 29);
            this.lblIpAddress.TabIndex = 0;
            this.lblIpAddress.Values.Text = "Hostname";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblAttention.Location = new System.Drawing.Point(13, 344);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 20;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // chkMergeImages
            // 
            this.chkMergeImages.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkMergeImages.Location = new System.Drawing.Point(13, 316);
            this.chkMergeImages.Name = "chkMergeImages";
            this.chkMergeImages.Size = new System.Drawing.Size(324, 29);
            this.chkMergeImages.TabIndex = 36;
            this.chkMergeImages.Values.Text = "Merge avatar with message image";
            // 
            // lblResult
            // 
            this.lblResult.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblResult.Location = new System.Drawing.Point(3, 424);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(544, 29);
            this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 28;
            this.lblResult.Values.Text = "";
            // 
            // SHSkypePanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "SHSkypePanel";
            this.Size = new System.Drawing.Size(550, 456);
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
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblLastDays;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtPath;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblPath;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtIpAddress;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblIpAddress;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblMaxPost;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudLastDays;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudMaxPost;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAttention;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdTest;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblResult;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdAvatar;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblSSH;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkMergeImages;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumAnchor;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideBody;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideSender;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideImage;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtPassword;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblPassword;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtEmail;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblEmail;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumScale;
    }
}

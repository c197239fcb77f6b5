namespace SHLiveCGBroadcast
{
    partial class LiveCGBroadcastPanel
    {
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
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.cboEncoding = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.lblEncoding = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.nudPort = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblPort = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtIpAddress = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblComPort = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEncoding)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.cboEncoding);
            this.pnlMain.Controls.Add(this.lblEncoding);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.nudPort);
            this.pnlMain.Controls.Add(this.lblPort);
            this.pnlMain.Controls.Add(this.txtIpAddress);
            this.pnlMain.Controls.Add(this.lblComPort);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.ControlClient;
            this.pnlMain.Size = new System.Drawing.Size(346, 237);
            this.pnlMain.TabIndex = 0;
            // 
            // cboEncoding
            // 
            this.cboEncoding.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEncoding.DropDownWidth = 154;
            this.cboEncoding.Location = new System.Drawing.Point(157, 125);
            this.cboEncoding.Name = "cboEncoding";
            this.cboEncoding.Size = new System.Drawing.Size(175, 21);
            this.cboEncoding.TabIndex = 30;
            // 
            // lblEncoding
            // 
            this.lblEncoding.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblEncoding.Location = new System.Drawing.Point(13, 123);
            this.lblEncoding.Name = "lblEncoding";
            this.lblEncoding.Size = new System.Drawing.Size(93, 29);
            this.lblEncoding.TabIndex = 31;
            this.lblEncoding.Values.Text = "Encoding";
            // 
            // lblTitle
            // 
            this.lblTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTitle.AutoSize = false;
            this.lblTitle.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblTitle.Location = new System.Drawing.Point(3, 3);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(340, 29);
            this.lblTitle.StateCommon.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblTitle.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblTitle.TabIndex = 29;
            this.lblTitle.Values.Text = "";
            // 
            // lblResult
            // 
            this.lblResult.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblResult.Location = new System.Drawing.Point(3, 205);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(340, 29);
            this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 28;
            this.lblResult.Values.Text = "";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblAttention.Location = new System.Drawing.Point(13, 152);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 8;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(113, 179);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new System.Drawing.Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 7;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new System.EventHandler(this.cmdTest_Click);
            // 
            // nudPort
            // 
            this.nudPort.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nudPort.Location = new System.Drawing.Point(157, 97);
            this.nudPort.Maximum = new decimal(new int[] {
            100000,
            0,
            0,
            0});
            this.nudPort.Name = "nudPort";
            this.nudPort.Size = new System.Drawing.Size(175, 22);
            this.nudPort.TabIndex = 2;
            // 
            // lblPort
            // 
            this.lblPort.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblPort.Location = new System.Drawing.Point(13, 94);
            this.lblPort.Name = "lblPort";
            this.lblPort.Size = new System.Drawing.Size(62, 29);
            this.lblPort.TabIndex = 6;
            this.lblPort.Values.ExtraText = "*";
            this.lblPort.Values.Text = "Port";
            // 
            // txtIpAddress
            // 
            this.txtIpAddress.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtIpAddress.Location = new System.Drawing.Point(157, 69);
            this.txtIpAddress.Name = "txtIpAddress";
            this.txtIpAddress.Size = new System.Drawing.Size(175, 20);
            this.txtIpAddress.TabIndex = 1;
            // 
            // lblComPort
            // 
            this.lblComPort.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblComPort.Location = new System.Drawing.Point(13, 66);
            this.lblComPort.Name = "lblComPort";
            this.lblComPort.Size = new System.Drawing.Size(112, 29);
            this.lblComPort.TabIndex = 2;
            this.lblComPort.Values.ExtraText = "*";
            this.lblComPort.Values.Text = "IpAddress";
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(157, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(175, 20);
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
            // LiveCGBroadcastPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "LiveCGBroadcastPanel";
            this.Size = new System.Drawing.Size(346, 237);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEncoding)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudPort;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblPort;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtIpAddress;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblComPort;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdTest;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAttention;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblResult;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEncoding;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblEncoding;
    }
}

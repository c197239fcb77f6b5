namespace SHTigerShark
{
    partial class TigerSharkPanel
    {
        /// <summary> 
        /// Variabile di progettazione necessaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Pulire le risorse in uso.
        /// </summary>
        /// <param name="disposing">ha valore true se le risorse gestite devono essere eliminate, false in caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione componenti

        /// <summary> 
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.txtReadCommunity = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.txtWriteCommunity = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.nudPort = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblUdpPort = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtIpAddress = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblComPort = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblReadCommunity = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblWriteCommunity = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.txtReadCommunity);
            this.pnlMain.Controls.Add(this.txtWriteCommunity);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.nudPort);
            this.pnlMain.Controls.Add(this.lblUdpPort);
            this.pnlMain.Controls.Add(this.txtIpAddress);
            this.pnlMain.Controls.Add(this.lblComPort);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Controls.Add(this.lblReadCommunity);
            this.pnlMain.Controls.Add(this.lblWriteCommunity);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate;
            this.pnlMain.Size = new System.Drawing.Size(346, 267);
            this.pnlMain.TabIndex = 0;
            // 
            // txtReadCommunity
            // 
            this.txtReadCommunity.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtReadCommunity.Location = new System.Drawing.Point(194, 127);
            this.txtReadCommunity.Name = "txtReadCommunity";
            this.txtReadCommunity.Size = new System.Drawing.Size(138, 20);
            this.txtReadCommunity.TabIndex = 32;
            this.txtReadCommunity.Text = "public";
            // 
            // txtWriteCommunity
            // 
            this.txtWriteCommunity.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtWriteCommunity.Location = new System.Drawing.Point(194, 155);
            this.txtWriteCommunity.Name = "txtWriteCommunity";
            this.txtWriteCommunity.Size = new System.Drawing.Size(138, 20);
            this.txtWriteCommunity.TabIndex = 30;
            this.txtWriteCommunity.Text = "private";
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
            this.lblResult.Location = new System.Drawing.Point(3, 235);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(340, 29);
            this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 28;
            this.lblResult.Values.Text = "";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblAttention.Location = new System.Drawing.Point(13, 179);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 8;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(113, 209);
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
            this.nudPort.Value = new decimal(new int[] {
            161,
            0,
            0,
            0});
            // 
            // lblUdpPort
            // 
            this.lblUdpPort.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblUdpPort.Location = new System.Drawing.Point(13, 94);
            this.lblUdpPort.Name = "lblUdpPort";
            this.lblUdpPort.Size = new System.Drawing.Size(105, 29);
            this.lblUdpPort.TabIndex = 6;
            this.lblUdpPort.Values.ExtraText = "*";
            this.lblUdpPort.Values.Text = "UDP Port";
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
            // lblReadCommunity
            // 
            this.lblReadCommunity.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblReadCommunity.Location = new System.Drawing.Point(13, 124);
            this.lblReadCommunity.Name = "lblReadCommunity";
            this.lblReadCommunity.Size = new System.Drawing.Size(175, 29);
            this.lblReadCommunity.TabIndex = 33;
            this.lblReadCommunity.Values.ExtraText = "*";
            this.lblReadCommunity.Values.Text = "Read Community";
            // 
            // lblWriteCommunity
            // 
            this.lblWriteCommunity.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblWriteCommunity.Location = new System.Drawing.Point(13, 152);
            this.lblWriteCommunity.Name = "lblWriteCommunity";
            this.lblWriteCommunity.Size = new System.Drawing.Size(180, 29);
            this.lblWriteCommunity.TabIndex = 31;
            this.lblWriteCommunity.Values.ExtraText = "*";
            this.lblWriteCommunity.Values.Text = "Write Community";
            // 
            // TigerSharkPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "TigerSharkPanel";
            this.Size = new System.Drawing.Size(346, 267);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudPort;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblUdpPort;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtIpAddress;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblComPort;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdTest;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAttention;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblResult;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtReadCommunity;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtWriteCommunity;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblReadCommunity;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblWriteCommunity;
    }
}

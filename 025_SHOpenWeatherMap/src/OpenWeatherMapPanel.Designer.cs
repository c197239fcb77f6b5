namespace SHOpenWeatherMap
{
    partial class OpenWeatherMapPanel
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.cboEnumScale = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.lblCity = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.listCities = new ComponentFactory.Krypton.Toolkit.KryptonListBox();
            this.cmdMoveDown = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.cmdMoveUp = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.cmdRemoveCity = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.cmdAddCity = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.cboCity = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cboCountry = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cboFields = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cmdAddFields = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
            this.cboMetric = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cboLanguage = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.chkHideBody = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideSender = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideImage = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.cboEnumAnchor = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.cmdAvatar = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.txtMessageFormat = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblMessageFormat = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudInterval = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblInterval = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblMetric = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblLanguage = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.chkMergeImages = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboCity)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboCountry)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboFields)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboMetric)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboLanguage)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.cboEnumScale);
            this.pnlMain.Controls.Add(this.lblCity);
            this.pnlMain.Controls.Add(this.listCities);
            this.pnlMain.Controls.Add(this.cmdMoveDown);
            this.pnlMain.Controls.Add(this.cmdMoveUp);
            this.pnlMain.Controls.Add(this.cmdRemoveCity);
            this.pnlMain.Controls.Add(this.cmdAddCity);
            this.pnlMain.Controls.Add(this.cboCity);
            this.pnlMain.Controls.Add(this.cboCountry);
            this.pnlMain.Controls.Add(this.cboFields);
            this.pnlMain.Controls.Add(this.cboMetric);
            this.pnlMain.Controls.Add(this.cboLanguage);
            this.pnlMain.Controls.Add(this.chkHideBody);
            this.pnlMain.Controls.Add(this.chkHideSender);
            this.pnlMain.Controls.Add(this.chkHideImage);
            this.pnlMain.Controls.Add(this.cboEnumAnchor);
            this.pnlMain.Controls.Add(this.cmdAvatar);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.txtMessageFormat);
            this.pnlMain.Controls.Add(this.lblMessageFormat);
            this.pnlMain.Controls.Add(this.nudInterval);
            this.pnlMain.Controls.Add(this.lblInterval);
            this.pnlMain.Controls.Add(this.lblMetric);
            this.pnlMain.Controls.Add(this.lblLanguage);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Controls.Add(this.chkMergeImages);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate;
            this.pnlMain.Size = new System.Drawing.Size(550, 521);
            this.pnlMain.TabIndex = 0;
            // 
            // cboEnumScale
            // 
            this.cboEnumScale.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboEnumScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumScale.DropDownWidth = 154;
            this.cboEnumScale.Location = new System.Drawing.Point(489, 351);
            this.cboEnumScale.Name = "cboEnumScale";
            this.cboEnumScale.Size = new System.Drawing.Size(47, 21);
            this.cboEnumScale.TabIndex = 62;
            // 
            // lblCity
            // 
            this.lblCity.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblCity.Location = new System.Drawing.Point(13, 181);
            this.lblCity.Name = "lblCity";
            this.lblCity.Size = new System.Drawing.Size(72, 29);
            this.lblCity.TabIndex = 61;
            this.lblCity.Values.ExtraText = "*";
            this.lblCity.Values.Text = "Cities";
            // 
            // listCities
            // 
            this.listCities.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.listCities.Location = new System.Drawing.Point(172, 212);
            this.listCities.Name = "listCities";
            this.listCities.ScrollAlwaysVisible = true;
            this.listCities.Size = new System.Drawing.Size(333, 96);
            this.listCities.TabIndex = 60;
            // 
            // cmdMoveDown
            // 
            this.cmdMoveDown.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdMoveDown.Location = new System.Drawing.Point(511, 243);
            this.cmdMoveDown.Name = "cmdMoveDown";
            this.cmdMoveDown.Size = new System.Drawing.Size(25, 25);
            this.cmdMoveDown.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdMoveDown.TabIndex = 59;
            this.cmdMoveDown.Values.Text = "";
            this.cmdMoveDown.Click += new System.EventHandler(this.cmdMovweDown_Click);
            // 
            // cmdMoveUp
            // 
            this.cmdMoveUp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdMoveUp.Location = new System.Drawing.Point(511, 212);
            this.cmdMoveUp.Name = "cmdMoveUp";
            this.cmdMoveUp.Size = new System.Drawing.Size(25, 25);
            this.cmdMoveUp.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdMoveUp.TabIndex = 58;
            this.cmdMoveUp.Values.Text = "";
            this.cmdMoveUp.Click += new System.EventHandler(this.cmdMoveUp_Click);
            // 
            // cmdRemoveCity
            // 
            this.cmdRemoveCity.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdRemoveCity.Location = new System.Drawing.Point(511, 283);
            this.cmdRemoveCity.Name = "cmdRemoveCity";
            this.cmdRemoveCity.Size = new System.Drawing.Size(25, 25);
            this.cmdRemoveCity.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdRemoveCity.TabIndex = 57;
            this.cmdRemoveCity.Values.Text = "-";
            this.cmdRemoveCity.Click += new System.EventHandler(this.cmdRemoveCity_Click);
            // 
            // cmdAddCity
            // 
            this.cmdAddCity.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdAddCity.Location = new System.Drawing.Point(511, 181);
            this.cmdAddCity.Name = "cmdAddCity";
            this.cmdAddCity.Size = new System.Drawing.Size(25, 25);
            this.cmdAddCity.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdAddCity.TabIndex = 56;
            this.cmdAddCity.Values.Text = "+";
            this.cmdAddCity.Click += new System.EventHandler(this.cmdAddCity_Click);
            // 
            // cboCity
            // 
            this.cboCity.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboCity.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest;
            this.cboCity.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cboCity.DropDownWidth = 154;
            this.cboCity.Location = new System.Drawing.Point(316, 185);
            this.cboCity.Name = "cboCity";
            this.cboCity.Size = new System.Drawing.Size(189, 21);
            this.cboCity.TabIndex = 55;
            // 
            // cboCountry
            // 
            this.cboCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCountry.DropDownWidth = 154;
            this.cboCountry.Location = new System.Drawing.Point(172, 185);
            this.cboCountry.Name = "cboCountry";
            this.cboCountry.Size = new System.Drawing.Size(138, 21);
            this.cboCountry.TabIndex = 54;
            this.cboCountry.SelectedIndexChanged += new System.EventHandler(this.cboCountry_SelectedIndexChanged);
            // 
            // cboFields
            // 
            this.cboFields.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cboFields.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecAny[] {
            this.cmdAddFields});
            this.cboFields.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFields.DropDownWidth = 154;
            this.cboFields.Location = new System.Drawing.Point(421, 69);
            this.cboFields.Name = "cboFields";
            this.cboFields.Size = new System.Drawing.Size(115, 24);
            this.cboFields.TabIndex = 53;
            // 
            // cmdAddFields
            // 
            this.cmdAddFields.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.NavigatorOverflow;
            this.cmdAddFields.Text = "+";
            this.cmdAddFields.UniqueName = "1D18F0DAA38C4C352BA10AD67BA4AD0A";
            this.cmdAddFields.Click += new System.EventHandler(this.cmdAddFields_Click);
            // 
            // cboMetric
            // 
            this.cboMetric.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboMetric.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboMetric.DropDownWidth = 154;
            this.cboMetric.Location = new System.Drawing.Point(172, 126);
            this.cboMetric.Name = "cboMetric";
            this.cboMetric.Size = new System.Drawing.Size(364, 21);
            this.cboMetric.TabIndex = 52;
            // 
            // cboLanguage
            // 
            this.cboLanguage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLanguage.DropDownWidth = 154;
            this.cboLanguage.Location = new System.Drawing.Point(172, 97);
            this.cboLanguage.Name = "cboLanguage";
            this.cboLanguage.Size = new System.Drawing.Size(364, 21);
            this.cboLanguage.TabIndex = 51;
            // 
            // chkHideBody
            // 
            this.chkHideBody.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideBody.Location = new System.Drawing.Point(343, 313);
            this.chkHideBody.Name = "chkHideBody";
            this.chkHideBody.Size = new System.Drawing.Size(116, 29);
            this.chkHideBody.TabIndex = 50;
            this.chkHideBody.Values.Text = "Hide body";
            // 
            // chkHideSender
            // 
            this.chkHideSender.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideSender.Location = new System.Drawing.Point(172, 313);
            this.chkHideSender.Name = "chkHideSender";
            this.chkHideSender.Size = new System.Drawing.Size(130, 29);
            this.chkHideSender.TabIndex = 49;
            this.chkHideSender.Values.Text = "Hide sender";
            // 
            // chkHideImage
            // 
            this.chkHideImage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideImage.Location = new System.Drawing.Point(13, 313);
            this.chkHideImage.Name = "chkHideImage";
            this.chkHideImage.Size = new System.Drawing.Size(125, 29);
            this.chkHideImage.TabIndex = 48;
            this.chkHideImage.Values.Text = "Hide image";
            // 
            // cboEnumAnchor
            // 
            this.cboEnumAnchor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumAnchor.DropDownWidth = 154;
            this.cboEnumAnchor.Location = new System.Drawing.Point(343, 351);
            this.cboEnumAnchor.Name = "cboEnumAnchor";
            this.cboEnumAnchor.Size = new System.Drawing.Size(143, 21);
            this.cboEnumAnchor.TabIndex = 41;
            // 
            // cmdAvatar
            // 
            this.cmdAvatar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdAvatar.Location = new System.Drawing.Point(511, 39);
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
            // lblResult
            // 
            this.lblResult.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblResult.Location = new System.Drawing.Point(3, 491);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(544, 29);
            this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 28;
            this.lblResult.Values.Text = "";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.ItalicControl;
            this.lblAttention.Location = new System.Drawing.Point(13, 375);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 23;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(215, 464);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new System.Drawing.Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 22;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new System.EventHandler(this.cmdTest_Click);
            // 
            // txtMessageFormat
            // 
            this.txtMessageFormat.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtMessageFormat.Location = new System.Drawing.Point(172, 69);
            this.txtMessageFormat.Name = "txtMessageFormat";
            this.txtMessageFormat.Size = new System.Drawing.Size(243, 20);
            this.txtMessageFormat.TabIndex = 1;
            // 
            // lblMessageFormat
            // 
            this.lblMessageFormat.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblMessageFormat.Location = new System.Drawing.Point(13, 66);
            this.lblMessageFormat.Name = "lblMessageFormat";
            this.lblMessageFormat.Size = new System.Drawing.Size(100, 29);
            this.lblMessageFormat.TabIndex = 13;
            this.lblMessageFormat.Values.ExtraText = "*";
            this.lblMessageFormat.Values.Text = "Message";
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
            this.nudInterval.Location = new System.Drawing.Point(172, 155);
            this.nudInterval.Maximum = new decimal(new int[] {
            3600,
            0,
            0,
            0});
            this.nudInterval.Minimum = new decimal(new int[] {
            60,
            0,
            0,
            0});
            this.nudInterval.Name = "nudInterval";
            this.nudInterval.Size = new System.Drawing.Size(364, 22);
            this.nudInterval.TabIndex = 4;
            this.nudInterval.Value = new decimal(new int[] {
            600,
            0,
            0,
            0});
            // 
            // lblInterval
            // 
            this.lblInterval.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblInterval.Location = new System.Drawing.Point(13, 150);
            this.lblInterval.Name = "lblInterval";
            this.lblInterval.Size = new System.Drawing.Size(153, 29);
            this.lblInterval.TabIndex = 6;
            this.lblInterval.Values.Text = "Refresh seconds";
            // 
            // lblMetric
            // 
            this.lblMetric.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblMetric.Location = new System.Drawing.Point(13, 122);
            this.lblMetric.Name = "lblMetric";
            this.lblMetric.Size = new System.Drawing.Size(69, 29);
            this.lblMetric.TabIndex = 4;
            this.lblMetric.Values.Text = "Metric";
            // 
            // lblLanguage
            // 
            this.lblLanguage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblLanguage.Location = new System.Drawing.Point(13, 94);
            this.lblLanguage.Name = "lblLanguage";
            this.lblLanguage.Size = new System.Drawing.Size(97, 29);
            this.lblLanguage.TabIndex = 2;
            this.lblLanguage.Values.Text = "Language";
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(172, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(333, 20);
            this.txtName.TabIndex = 0;
            // 
            // lblName
            // 
            this.lblName.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblName.Location = new System.Drawing.Point(13, 38);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(140, 29);
            this.lblName.TabIndex = 0;
            this.lblName.Values.ExtraText = "*";
            this.lblName.Values.Text = "Source Name";
            // 
            // chkMergeImages
            // 
            this.chkMergeImages.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkMergeImages.Location = new System.Drawing.Point(13, 345);
            this.chkMergeImages.Name = "chkMergeImages";
            this.chkMergeImages.Size = new System.Drawing.Size(324, 29);
            this.chkMergeImages.TabIndex = 40;
            this.chkMergeImages.Values.Text = "Merge avatar with message image";
            // 
            // OpenWeatherMapPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "OpenWeatherMapPanel";
            this.Size = new System.Drawing.Size(550, 521);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboCity)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboCountry)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboFields)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboMetric)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboLanguage)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudInterval;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblInterval;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblMetric;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblLanguage;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtMessageFormat;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblMessageFormat;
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
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboLanguage;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboMetric;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboFields;
        private ComponentFactory.Krypton.Toolkit.ButtonSpecAny cmdAddFields;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboCity;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboCountry;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblCity;
        private ComponentFactory.Krypton.Toolkit.KryptonListBox listCities;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdMoveDown;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdMoveUp;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdRemoveCity;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdAddCity;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumScale;
    }
}

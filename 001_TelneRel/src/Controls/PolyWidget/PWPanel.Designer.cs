namespace TelneRel.Controls.PolyWidget
{
    partial class PWPanel
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.buttonN = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.pltStandard = new ComponentFactory.Krypton.Toolkit.KryptonPalette(this.components);
            this.specialButton1 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.button8 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.button7 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.button6 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.button5 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.button4 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.button3 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.button2 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.button1 = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.pltLed = new ComponentFactory.Krypton.Toolkit.KryptonPalette(this.components);
            this.pnlHeader = new ComponentFactory.Krypton.Toolkit.KryptonHeader();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlMain.BackColor = System.Drawing.Color.Silver;
            this.pnlMain.Controls.Add(this.buttonN);
            this.pnlMain.Controls.Add(this.specialButton1);
            this.pnlMain.Controls.Add(this.button8);
            this.pnlMain.Controls.Add(this.button7);
            this.pnlMain.Controls.Add(this.button6);
            this.pnlMain.Controls.Add(this.button5);
            this.pnlMain.Controls.Add(this.button4);
            this.pnlMain.Controls.Add(this.button3);
            this.pnlMain.Controls.Add(this.button2);
            this.pnlMain.Controls.Add(this.button1);
            this.pnlMain.Location = new System.Drawing.Point(10, 1);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(680, 61);
            this.pnlMain.TabIndex = 62;
            // 
            // buttonN
            // 
            this.buttonN.Location = new System.Drawing.Point(537, 22);
            this.buttonN.Name = "buttonN";
            this.buttonN.Palette = this.pltStandard;
            this.buttonN.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.buttonN.Size = new System.Drawing.Size(35, 35);
            this.buttonN.TabIndex = 71;
            this.buttonN.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.buttonN.Values.Text = "...";
            this.buttonN.Visible = false;
            this.buttonN.Click += new System.EventHandler(this.buttonN_Click);
            // 
            // pltStandard
            // 
            this.pltStandard.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2007Blue;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1 = System.Drawing.Color.Gray;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2 = System.Drawing.Color.FromArgb(74, 74, 74);
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Back.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Border.Color1 = System.Drawing.Color.FromArgb(115, 115, 115);
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Border.Color2 = System.Drawing.Color.FromArgb(115, 115, 115);
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Border.DrawBorders = ((ComponentFactory.Krypton.Toolkit.PaletteDrawBorders)((((ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Top | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Bottom) 
            | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Left) 
            | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Right)));
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Border.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Border.Rounding = 4;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Border.Width = 2;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Color1 = System.Drawing.Color.FromArgb(240, 240, 240, 240);
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Color2 = System.Drawing.Color.FromArgb(240, 240, 240, 240);
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Font = new System.Drawing.Font("Calibri", 12F, System.Drawing.FontStyle.Bold);
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Hint = ComponentFactory.Krypton.Toolkit.PaletteTextHint.AntiAlias;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.MultiLineH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.pltStandard.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Trim = ComponentFactory.Krypton.Toolkit.PaletteTextTrim.Inherit;
            // 
            // specialButton1
            // 
            this.specialButton1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.specialButton1.Location = new System.Drawing.Point(578, 5);
            this.specialButton1.Name = "specialButton1";
            this.specialButton1.Palette = this.pltStandard;
            this.specialButton1.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.specialButton1.Size = new System.Drawing.Size(101, 52);
            this.specialButton1.StateCommon.Border.Color1 = System.Drawing.Color.FromArgb(64, 64, 64);
            this.specialButton1.StateCommon.Border.Color2 = System.Drawing.Color.FromArgb(64, 64, 64);
            this.specialButton1.StateCommon.Border.DrawBorders = ((ComponentFactory.Krypton.Toolkit.PaletteDrawBorders)((((ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Top | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Bottom) 
            | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Left) 
            | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Right)));
            this.specialButton1.StateCommon.Border.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.specialButton1.StateCommon.Border.Rounding = 5;
            this.specialButton1.StateCommon.Border.Width = 2;
            this.specialButton1.StateCommon.Content.ShortText.Color1 = System.Drawing.Color.FromArgb(240, 240, 240, 240);
            this.specialButton1.StateCommon.Content.ShortText.Color2 = System.Drawing.Color.FromArgb(240, 240, 240, 240);
            this.specialButton1.StateCommon.Content.ShortText.Font = new System.Drawing.Font("Calibri", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.specialButton1.StateCommon.Content.ShortText.Hint = ComponentFactory.Krypton.Toolkit.PaletteTextHint.AntiAlias;
            this.specialButton1.StateCommon.Content.ShortText.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.specialButton1.StateCommon.Content.ShortText.Trim = ComponentFactory.Krypton.Toolkit.PaletteTextTrim.Inherit;
            this.specialButton1.TabIndex = 70;
            this.specialButton1.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.specialButton1.Values.Text = "BTN 1";
            this.specialButton1.Click += new System.EventHandler(this.specialButton1_Click);
            // 
            // button8
            // 
            this.button8.Location = new System.Drawing.Point(470, 5);
            this.button8.Name = "button8";
            this.button8.Palette = this.pltStandard;
            this.button8.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.button8.Size = new System.Drawing.Size(61, 52);
            this.button8.TabIndex = 69;
            this.button8.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.button8.Values.Text = "BTN 8";
            this.button8.Click += new System.EventHandler(this.button1_Click);
            this.button8.MouseDown += new System.Windows.Forms.MouseEventHandler(this.button1_MouseDown);
            // 
            // button7
            // 
            this.button7.Location = new System.Drawing.Point(403, 5);
            this.button7.Name = "button7";
            this.button7.Palette = this.pltStandard;
            this.button7.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.button7.Size = new System.Drawing.Size(61, 52);
            this.button7.TabIndex = 68;
            this.button7.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.button7.Values.Text = "BTN 7";
            this.button7.Click += new System.EventHandler(this.button1_Click);
            this.button7.MouseDown += new System.Windows.Forms.MouseEventHandler(this.button1_MouseDown);
            // 
            // button6
            // 
            this.button6.Location = new System.Drawing.Point(336, 5);
            this.button6.Name = "button6";
            this.button6.Palette = this.pltStandard;
            this.button6.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.button6.Size = new System.Drawing.Size(61, 52);
            this.button6.TabIndex = 67;
            this.button6.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.button6.Values.Text = "BTN 6";
            this.button6.Click += new System.EventHandler(this.button1_Click);
            this.button6.MouseDown += new System.Windows.Forms.MouseEventHandler(this.button1_MouseDown);
            // 
            // button5
            // 
            this.button5.Location = new System.Drawing.Point(269, 5);
            this.button5.Name = "button5";
            this.button5.Palette = this.pltStandard;
            this.button5.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.button5.Size = new System.Drawing.Size(61, 52);
            this.button5.TabIndex = 66;
            this.button5.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.button5.Values.Text = "BTN 5";
            this.button5.Click += new System.EventHandler(this.button1_Click);
            this.button5.MouseDown += new System.Windows.Forms.MouseEventHandler(this.button1_MouseDown);
            // 
            // button4
            // 
            this.button4.Location = new System.Drawing.Point(202, 5);
            this.button4.Name = "button4";
            this.button4.Palette = this.pltStandard;
            this.button4.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.button4.Size = new System.Drawing.Size(61, 52);
            this.button4.TabIndex = 65;
            this.button4.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.button4.Values.Text = "BTN 4";
            this.button4.Click += new System.EventHandler(this.button1_Click);
            this.button4.MouseDown += new System.Windows.Forms.MouseEventHandler(this.button1_MouseDown);
            // 
            // button3
            // 
            this.button3.Location = new System.Drawing.Point(135, 5);
            this.button3.Name = "button3";
            this.button3.Palette = this.pltStandard;
            this.button3.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.button3.Size = new System.Drawing.Size(61, 52);
            this.button3.TabIndex = 64;
            this.button3.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.button3.Values.Text = "BTN 3";
            this.button3.Click += new System.EventHandler(this.button1_Click);
            this.button3.MouseDown += new System.Windows.Forms.MouseEventHandler(this.button1_MouseDown);
            // 
            // button2
            // 
            this.button2.Location = new System.Drawing.Point(68, 5);
            this.button2.Name = "button2";
            this.button2.Palette = this.pltStandard;
            this.button2.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.button2.Size = new System.Drawing.Size(61, 52);
            this.button2.TabIndex = 63;
            this.button2.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.button2.Values.Text = "BTN 2";
            this.button2.Click += new System.EventHandler(this.button1_Click);
            this.button2.MouseDown += new System.Windows.Forms.MouseEventHandler(this.button1_MouseDown);
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(1, 5);
            this.button1.Name = "button1";
            this.button1.Palette = this.pltStandard;
            this.button1.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom;
            this.button1.Size = new System.Drawing.Size(61, 52);
            this.button1.TabIndex = 62;
            this.button1.Values.ImageTransparentColor = System.Drawing.Color.FromArgb(80, 80, 80);
            this.button1.Values.Text = "BTN 1";
            this.button1.Click += new System.EventHandler(this.button1_Click);
            this.button1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.button1_MouseDown);
            this.button1.MouseEnter += new System.EventHandler(this.button1_MouseEnter);
            this.button1.MouseLeave += new System.EventHandler(this.button1_MouseLeave);
            // 
            // pltLed
            // 
            this.pltLed.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Office2007Blue;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1 = System.Drawing.Color.Silver;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Back.Color2 = System.Drawing.Color.White;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Back.ColorStyle = ComponentFactory.Krypton.Toolkit.PaletteColorStyle.Linear;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Back.Image = TelneRel.Properties.Resources.ledgrey;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Back.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Tile;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Border.DrawBorders = ((ComponentFactory.Krypton.Toolkit.PaletteDrawBorders)((((ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Top | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Bottom) 
            | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Left) 
            | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Right)));
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Border.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Border.Rounding = 0;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Border.Width = 0;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Color1 = System.Drawing.Color.FromArgb(240, 240, 240, 240);
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Color2 = System.Drawing.Color.FromArgb(240, 240, 240, 240);
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Font = new System.Drawing.Font("Calibri", 12F, System.Drawing.FontStyle.Bold);
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Hint = ComponentFactory.Krypton.Toolkit.PaletteTextHint.AntiAlias;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.TextV = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Far;
            this.pltLed.ButtonStyles.ButtonStandalone.StateCommon.Content.ShortText.Trim = ComponentFactory.Krypton.Toolkit.PaletteTextTrim.Hide;
            // 
            // pnlHeader
            // 
            this.pnlHeader.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlHeader.AutoSize = false;
            this.pnlHeader.HeaderStyle = ComponentFactory.Krypton.Toolkit.HeaderStyle.Primary;
            this.pnlHeader.Location = new System.Drawing.Point(-1, -1);
            this.pnlHeader.Name = "pnlHeader";
            this.pnlHeader.Size = new System.Drawing.Size(702, 66);
            this.pnlHeader.StateCommon.Back.Color1 = System.Drawing.Color.FromArgb(115, 115, 115);
            this.pnlHeader.StateCommon.Back.Color2 = System.Drawing.Color.FromArgb(115, 115, 115);
            this.pnlHeader.StateCommon.Back.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.pnlHeader.StateCommon.Border.Color1 = System.Drawing.Color.FromArgb(60, 60, 60);
            this.pnlHeader.StateCommon.Border.Color2 = System.Drawing.Color.FromArgb(60, 60, 60);
            this.pnlHeader.StateCommon.Border.DrawBorders = ((ComponentFactory.Krypton.Toolkit.PaletteDrawBorders)((((ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Top | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Bottom) 
            | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Left) 
            | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Right)));
            this.pnlHeader.StateCommon.Border.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.pnlHeader.StateCommon.Border.Rounding = 10;
            this.pnlHeader.StateCommon.Border.Width = 2;
            this.pnlHeader.StateCommon.Content.ShortText.Color1 = System.Drawing.Color.FromArgb(240, 240, 240);
            this.pnlHeader.StateCommon.Content.ShortText.Color2 = System.Drawing.Color.FromArgb(240, 240, 240);
            this.pnlHeader.StateCommon.Content.ShortText.Font = new System.Drawing.Font("Calibri", 22F);
            this.pnlHeader.StateCommon.Content.ShortText.Hint = ComponentFactory.Krypton.Toolkit.PaletteTextHint.Inherit;
            this.pnlHeader.StateCommon.Content.ShortText.ImageStyle = ComponentFactory.Krypton.Toolkit.PaletteImageStyle.Inherit;
            this.pnlHeader.StateCommon.Content.ShortText.Trim = ComponentFactory.Krypton.Toolkit.PaletteTextTrim.Inherit;
            this.pnlHeader.TabIndex = 61;
            this.pnlHeader.Values.Description = "";
            this.pnlHeader.Values.Heading = "";
            this.pnlHeader.Values.Image = null;
            // 
            // timer1
            // 
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // PWPanel
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.BackColor = System.Drawing.Color.Blue;
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnlHeader);
            this.Name = "PWPanel";
            this.Size = new System.Drawing.Size(700, 64);
            this.Resize += new System.EventHandler(this.PWPanel_Resize);
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Panel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonHeader pnlHeader;
        private System.Windows.Forms.Timer timer1;
        private ComponentFactory.Krypton.Toolkit.KryptonButton button1;
        private ComponentFactory.Krypton.Toolkit.KryptonButton specialButton1;
        private ComponentFactory.Krypton.Toolkit.KryptonButton button8;
        private ComponentFactory.Krypton.Toolkit.KryptonButton button7;
        private ComponentFactory.Krypton.Toolkit.KryptonButton button6;
        private ComponentFactory.Krypton.Toolkit.KryptonButton button5;
        private ComponentFactory.Krypton.Toolkit.KryptonButton button4;
        private ComponentFactory.Krypton.Toolkit.KryptonButton button3;
        private ComponentFactory.Krypton.Toolkit.KryptonButton button2;
        private ComponentFactory.Krypton.Toolkit.KryptonPalette pltStandard;
        private ComponentFactory.Krypton.Toolkit.KryptonPalette pltLed;
        private ComponentFactory.Krypton.Toolkit.KryptonButton buttonN;
    }
}

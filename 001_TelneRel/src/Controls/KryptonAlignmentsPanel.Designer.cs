namespace TelneRel.Controls
{
    partial class KryptonAlignmentsPanel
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
            this.components = new System.ComponentModel.Container();
            this.chkTopLeft = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.tabAlignment = new System.Windows.Forms.TableLayoutPanel();
            this.chkAuto = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.chkTopCenter = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.chkTopRight = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.chkMiddleLeft = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.chkMiddleCenter = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.chkMiddleRight = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.chkBottomLeft = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.chkBottomCenter = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.chkBottomRight = new ComponentFactory.Krypton.Toolkit.KryptonCheckButton();
            this.kAlignment = new ComponentFactory.Krypton.Toolkit.KryptonCheckSet(this.components);
            this.tabAlignment.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.kAlignment)).BeginInit();
            this.SuspendLayout();
            // 
            // tabAnchorStyles
            // 
            this.tabAlignment.BackColor = System.Drawing.Color.Transparent;
            this.tabAlignment.ColumnCount = 3;
            this.tabAlignment.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tabAlignment.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tabAlignment.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
            this.tabAlignment.Controls.Add(this.chkBottomRight, 2, 2);
            this.tabAlignment.Controls.Add(this.chkBottomCenter, 1, 2);
            this.tabAlignment.Controls.Add(this.chkBottomLeft, 0, 2);
            this.tabAlignment.Controls.Add(this.chkMiddleRight, 2, 1);
            this.tabAlignment.Controls.Add(this.chkMiddleCenter, 1, 1);
            this.tabAlignment.Controls.Add(this.chkMiddleLeft, 0, 1);
            this.tabAlignment.Controls.Add(this.chkTopRight, 2, 0);
            this.tabAlignment.Controls.Add(this.chkTopCenter, 1, 0);
            this.tabAlignment.Controls.Add(this.chkTopLeft, 0, 0);
            this.tabAlignment.Controls.Add(this.chkAuto, 0, 3);
            this.tabAlignment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabAlignment.Location = new System.Drawing.Point(0, 0);
            this.tabAlignment.Name = "tabAnchorStyles";
            this.tabAlignment.RowCount = 4;
            this.tabAlignment.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tabAlignment.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tabAlignment.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tabAlignment.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tabAlignment.Size = new System.Drawing.Size(200, 100);
            this.tabAlignment.TabIndex = 1;
            // 
            // chkTopLeft
            // 
            this.chkTopLeft.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkTopLeft.Location = new System.Drawing.Point(3, 3);
            this.chkTopLeft.Margin = new System.Windows.Forms.Padding(0, 0, 3, 3);
            this.chkTopLeft.Name = "chkTopLeft";
            this.chkTopLeft.Size = new System.Drawing.Size(60, 27);
            this.chkTopLeft.TabIndex = 0;
            this.chkTopLeft.Values.Text = "";
            this.chkTopLeft.Tag = ContentAlignments.TopLeft;
            this.chkTopLeft.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkTopCenter
            // 
            this.chkTopCenter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkTopCenter.Location = new System.Drawing.Point(69, 3);
            this.chkTopCenter.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.chkTopCenter.Name = "chkTopCenter";
            this.chkTopCenter.Size = new System.Drawing.Size(60, 27);
            this.chkTopCenter.TabIndex = 1;
            this.chkTopCenter.Values.Text = "";
            this.chkTopCenter.Tag = ContentAlignments.TopCenter;
            this.chkTopCenter.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkTopRight
            // 
            this.chkTopRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkTopRight.Location = new System.Drawing.Point(135, 3);
            this.chkTopRight.Margin = new System.Windows.Forms.Padding(3, 0, 0, 3);
            this.chkTopRight.Name = "chkTopRight";
            this.chkTopRight.Size = new System.Drawing.Size(62, 27);
            this.chkTopRight.TabIndex = 2;
            this.chkTopRight.Values.Text = "";
            this.chkTopRight.Tag = ContentAlignments.TopRight;
            this.chkTopRight.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkMiddleLeft
            // 
            this.chkMiddleLeft.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkMiddleLeft.Location = new System.Drawing.Point(3, 36);
            this.chkMiddleLeft.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
            this.chkMiddleLeft.Name = "chkMiddleLeft";
            this.chkMiddleLeft.Size = new System.Drawing.Size(60, 27);
            this.chkMiddleLeft.TabIndex = 3;
            this.chkMiddleLeft.Values.Text = "";
            this.chkMiddleLeft.Tag = ContentAlignments.MiddleLeft;
            this.chkMiddleLeft.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkMiddleCenter
            // 
            this.chkMiddleCenter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkMiddleCenter.Location = new System.Drawing.Point(69, 36);
            this.chkMiddleCenter.Name = "chkMiddleCenter";
            this.chkMiddleCenter.Size = new System.Drawing.Size(60, 27);
            this.chkMiddleCenter.TabIndex = 4;
            this.chkMiddleCenter.Values.Text = "";
            this.chkMiddleCenter.Tag = ContentAlignments.MiddleCenter;
            this.chkMiddleCenter.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkMiddleRight
            // 
            this.chkMiddleRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkMiddleRight.Location = new System.Drawing.Point(135, 36);
            this.chkMiddleRight.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.chkMiddleRight.Name = "chkMiddleRight";
            this.chkMiddleRight.Size = new System.Drawing.Size(62, 27);
            this.chkMiddleRight.TabIndex = 5;
            this.chkMiddleRight.Values.Text = "";
            this.chkMiddleRight.Tag = ContentAlignments.MiddleRight;
            this.chkMiddleRight.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkBottomLeft
            // 
            this.chkBottomLeft.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkBottomLeft.Location = new System.Drawing.Point(3, 69);
            this.chkBottomLeft.Margin = new System.Windows.Forms.Padding(0, 3, 3, 0);
            this.chkBottomLeft.Name = "chkBottomLeft";
            this.chkBottomLeft.Size = new System.Drawing.Size(60, 28);
            this.chkBottomLeft.TabIndex = 6;
            this.chkBottomLeft.Values.Text = "";
            this.chkBottomLeft.Tag = ContentAlignments.BottomLeft;
            this.chkBottomLeft.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkBottomCenter
            // 
            this.chkBottomCenter.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkBottomCenter.Location = new System.Drawing.Point(69, 69);
            this.chkBottomCenter.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
            this.chkBottomCenter.Name = "chkBottomCenter";
            this.chkBottomCenter.Size = new System.Drawing.Size(60, 28);
            this.chkBottomCenter.TabIndex = 7;
            this.chkBottomCenter.Values.Text = "";
            this.chkBottomCenter.Tag = ContentAlignments.BottomCenter;
            this.chkBottomCenter.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkBottomRight
            // 
            this.chkBottomRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkBottomRight.Location = new System.Drawing.Point(135, 69);
            this.chkBottomRight.Margin = new System.Windows.Forms.Padding(3, 3, 0, 0);
            this.chkBottomRight.Name = "chkBottomRight";
            this.chkBottomRight.Size = new System.Drawing.Size(62, 28);
            this.chkBottomRight.TabIndex = 8;
            this.chkBottomRight.Values.Text = "";
            this.chkBottomRight.Tag = ContentAlignments.BottomRight;
            this.chkBottomRight.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // chkAuto
            // 
            this.tabAlignment.SetColumnSpan(this.chkAuto, 3);
            this.chkAuto.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkAuto.Location = new System.Drawing.Point(135, 69);
            this.chkAuto.Margin = new System.Windows.Forms.Padding(0, 3, 0, 0);
            this.chkAuto.Name = "chkAuto";
            this.chkAuto.Size = new System.Drawing.Size(62, 28);
            this.chkAuto.TabIndex = 9;
            this.chkAuto.Values.Text = "";
            this.chkAuto.Tag = ContentAlignments.Auto;
            this.chkAuto.Click += new System.EventHandler(this.CheckButton_Click);
            // 
            // kAlignment
            // 
            this.kAlignment.CheckButtons.Add(this.chkTopLeft);
            this.kAlignment.CheckButtons.Add(this.chkTopCenter);
            this.kAlignment.CheckButtons.Add(this.chkTopRight);
            this.kAlignment.CheckButtons.Add(this.chkMiddleLeft);
            this.kAlignment.CheckButtons.Add(this.chkMiddleCenter);
            this.kAlignment.CheckButtons.Add(this.chkMiddleRight);
            this.kAlignment.CheckButtons.Add(this.chkBottomLeft);
            this.kAlignment.CheckButtons.Add(this.chkBottomCenter);
            this.kAlignment.CheckButtons.Add(this.chkBottomRight);
            this.kAlignment.CheckButtons.Add(this.chkAuto);
            this.kAlignment.CheckedButtonChanged += new System.EventHandler(this.kAlignment_CheckedButtonChanged);
            // 
            // Alignment
            // 
            this.Controls.Add(this.tabAlignment);
            this.Name = "Alignment";
            this.Size = new System.Drawing.Size(100, 100);
            this.tabAlignment.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.kAlignment)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tabAlignment;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkBottomRight;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkBottomCenter;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkBottomLeft;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkMiddleRight;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkMiddleCenter;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkMiddleLeft;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkTopRight;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkTopCenter;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkTopLeft;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckButton chkAuto;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckSet kAlignment;
    }
}

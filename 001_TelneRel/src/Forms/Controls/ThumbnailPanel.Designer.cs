namespace TelneRel.Forms.Controls {
    partial class ThumbnailPanel {
        /// <summary> 
        /// 設計工具所需的變數。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// 清除任何使用中的資源。
        /// </summary>
        /// <param name="disposing">如果應該處置 Managed 資源則為 true，否則為 false。</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region 元件設計工具產生的程式碼

        /// <summary>
        /// 此為設計工具支援所需的方法 - 請勿使用程式碼編輯器修改
        /// 這個方法的內容。
        /// </summary>
        private void InitializeComponent() {
            this.flowThumbnail = new TelneRel.Forms.Controls.FlowTable();
            this.vSlider = new ComponentFactory.Krypton.Toolkit.KryptonSlider();
            this.hSlider = new ComponentFactory.Krypton.Toolkit.KryptonSlider();
            this.tabThumbnail = new System.Windows.Forms.TableLayoutPanel();
            this.tabThumbnail.SuspendLayout();
            this.flowThumbnail.SuspendLayout();
            this.SuspendLayout();
            // 
            // flowThumbnail
            // 
            this.flowThumbnail.BackColor = System.Drawing.Color.Transparent;
            this.flowThumbnail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.flowThumbnail.FlowDirection = System.Windows.Forms.FlowDirection.LeftToRight;
            this.flowThumbnail.Location = new System.Drawing.Point(0, 0);
            this.flowThumbnail.Margin = new System.Windows.Forms.Padding(0);
            this.flowThumbnail.Name = "flowThumbnail";
            this.flowThumbnail.Size = new System.Drawing.Size(140, 140);
            this.flowThumbnail.TabIndex = 0;
            this.flowThumbnail.ScrollVisible += new TelneRel.Forms.Controls.FlowTable.ScrollVisibleEventHandler(this.flowThumbnail_ScrollVisible);
            this.flowThumbnail.MouseDoubleClick += new TelneRel.Forms.Controls.FlowTable.OnMouseDoubleClickEventHandler(this.flowThumbnail_MouseDoubleClick);
            this.flowThumbnail.MouseClick += new TelneRel.Forms.Controls.FlowTable.OnMouseClickEventHandler(this.flowThumbnail_MouseClick);
            this.flowThumbnail.MouseHover += new TelneRel.Forms.Controls.FlowTable.OnMouseHoverEventHandler(this.flowThumbnail_MouseHover);
            // 
            // vSlider
            // 
            this.vSlider.BackColor = System.Drawing.Color.Transparent;
            this.vSlider.BorderRoundRectSize = new System.Drawing.Size(8, 8);
            this.vSlider.Dock = System.Windows.Forms.DockStyle.Fill;
            this.vSlider.LargeChange = ((uint)(5u));
            this.vSlider.Location = new System.Drawing.Point(140, 0);
            this.vSlider.Margin = new System.Windows.Forms.Padding(0);
            this.vSlider.Name = "vSlider";
            this.vSlider.Orientation = System.Windows.Forms.Orientation.Vertical;
            this.vSlider.Size = new System.Drawing.Size(10, 140);
            this.vSlider.SmallChange = ((uint)(1u));
            this.vSlider.TabIndex = 1;
            this.vSlider.Text = "";
            this.vSlider.ThumbRoundRectSize = new System.Drawing.Size(8, 8);
            this.vSlider.Value = 0;
            this.vSlider.ValueChanged += new System.EventHandler(this.vSlider_ValueChanged);
            this.vSlider.Scroll += new System.Windows.Forms.ScrollEventHandler(this.vSlider_Scroll);
            // 
            // hSlider
            // 
            this.hSlider.BackColor = System.Drawing.Color.Transparent;
            this.hSlider.BorderRoundRectSize = new System.Drawing.Size(8, 8);
            this.hSlider.Dock = System.Windows.Forms.DockStyle.Fill;
            this.hSlider.LargeChange = ((uint)(5u));
            this.hSlider.Location = new System.Drawing.Point(0, 140);
            this.hSlider.Margin = new System.Windows.Forms.Padding(0);
            this.hSlider.Name = "hSlider";
            this.hSlider.Size = new System.Drawing.Size(140, 10);
            this.hSlider.SmallChange = ((uint)(1u));
            this.hSlider.TabIndex = 2;
            this.hSlider.ThumbRoundRectSize = new System.Drawing.Size(8, 8);
            this.hSlider.Value = 0;
            this.hSlider.ValueChanged += new System.EventHandler(this.hSlider_ValueChanged);
            this.hSlider.Scroll += new System.Windows.Forms.ScrollEventHandler(this.hSlider_Scroll);
            // 
            // tabThumbnail
            // 
            this.tabThumbnail.BackColor = System.Drawing.Color.Transparent;
            this.tabThumbnail.ColumnCount = 2;
            this.tabThumbnail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tabThumbnail.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tabThumbnail.Controls.Add(this.flowThumbnail, 0, 0);
            this.tabThumbnail.Controls.Add(this.hSlider, 0, 1);
            this.tabThumbnail.Controls.Add(this.vSlider, 1, 0);
            this.tabThumbnail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabThumbnail.Location = new System.Drawing.Point(0, 0);
            this.tabThumbnail.Name = "tabThumbnail";
            this.tabThumbnail.RowCount = 2;
            this.tabThumbnail.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tabThumbnail.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 10F));
            this.tabThumbnail.Size = new System.Drawing.Size(150, 150);
            this.tabThumbnail.TabIndex = 3;
            this.tabThumbnail.Resize += new System.EventHandler(this.tabThumbnail_Resize);
            // 
            // ThumbnailPanel
            // 
            this.Controls.Add(this.tabThumbnail);
            this.Name = "ThumbnailPanel";
            this.flowThumbnail.ResumeLayout(false);
            this.tabThumbnail.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private FlowTable flowThumbnail;
        protected ComponentFactory.Krypton.Toolkit.KryptonSlider vSlider;
        private System.Windows.Forms.TableLayoutPanel tabThumbnail;
        protected ComponentFactory.Krypton.Toolkit.KryptonSlider hSlider;
    }
}

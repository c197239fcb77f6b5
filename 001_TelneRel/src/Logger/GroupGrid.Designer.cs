namespace TelneRel.Logger
{
    partial class GroupGrid
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            DeInitTick();
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.cmdWatchFolder = new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.dataGridView = new ComponentFactory.Krypton.Toolkit.KryptonDataGridView();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.Panel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).BeginInit();
            this.SuspendLayout();
            // 
            // kryptonHeaderGroup1
            // 
            this.AllowButtonSpecToolTips = true;
            this.AutoCollapseArrow = false;
            this.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.cmdWatchFolder});
            this.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary;
            this.HeaderVisibleSecondary = false;
            this.Location = new System.Drawing.Point(0, 0);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "kryptonHeaderGroup1";
            // 
            // kryptonHeaderGroup1.Panel
            // 
            this.Panel.Controls.Add(this.dataGridView);
            this.Size = new System.Drawing.Size(150, 150);
            this.TabIndex = 51;
            this.ValuesPrimary.Heading = "Log";
            this.ValuesPrimary.Image = null;
            // 
            // cmdWatchFolder
            // 
            this.cmdWatchFolder.Enabled = ComponentFactory.Krypton.Toolkit.ButtonEnabled.False;
            this.cmdWatchFolder.Checked = ComponentFactory.Krypton.Toolkit.ButtonCheckState.Unchecked;
            this.cmdWatchFolder.Image = global::TelneRel.Properties.Resources.eye;
            this.cmdWatchFolder.ToolTipBody = "Enable autoupdate Logs";
            this.cmdWatchFolder.UniqueName = "2C8D8FCF320145D2FD99FB6CB7DBF741";
            this.cmdWatchFolder.Click += new System.EventHandler(this.cmdWatchFolder_Click);
            // 
            // dataGridView
            // 
            this.dataGridView.AllowDrop = true;
            this.dataGridView.AllowUserToAddRows = false;
            this.dataGridView.AllowUserToDeleteRows = false;
            this.dataGridView.AllowUserToOrderColumns = true;
            this.dataGridView.AllowUserToResizeRows = false;
            this.dataGridView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dataGridView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dataGridView.GridStyles.Style = ComponentFactory.Krypton.Toolkit.DataGridViewStyle.Sheet;
            this.dataGridView.GridStyles.StyleBackground = (ComponentFactory.Krypton.Toolkit.PaletteBackStyle)44;
            this.dataGridView.GridStyles.StyleColumn = ComponentFactory.Krypton.Toolkit.GridStyle.Sheet;
            this.dataGridView.GridStyles.StyleDataCells = ComponentFactory.Krypton.Toolkit.GridStyle.Sheet;
            this.dataGridView.GridStyles.StyleRow = ComponentFactory.Krypton.Toolkit.GridStyle.Sheet;
            this.dataGridView.Location = new System.Drawing.Point(0, 0);
            this.dataGridView.Name = "dataGridView";
            this.dataGridView.ReadOnly = true;
            this.dataGridView.RowHeadersVisible = false;
            this.dataGridView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dataGridView.MultiSelect = false;
            this.dataGridView.Size = new System.Drawing.Size(148, 127);
            this.dataGridView.StateNormal.HeaderColumn.Back.Color1 = System.Drawing.SystemColors.Highlight;
            this.dataGridView.StateNormal.HeaderColumn.Content.Color1 = System.Drawing.SystemColors.Info;
            this.dataGridView.StateNormal.HeaderRow.Back.Color1 = System.Drawing.SystemColors.Highlight;
            this.dataGridView.TabIndex = 43;
            this.dataGridView.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_CellMouseClick);
            this.dataGridView.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dataGridView_CellFormatting);
            this.dataGridView.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dataGridView_ColumnHeaderMouseClick);
            this.dataGridView.RowPrePaint += new System.Windows.Forms.DataGridViewRowPrePaintEventHandler(this.dataGridView_RowPrePaint);
            this.dataGridView.SelectionChanged += new System.EventHandler(this.dataGridView_SelectionChanged);
            // 
            // GroupGrid
            // 
            this.Name = "GroupGrid";
            this.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridView)).EndInit();
            this.ResumeLayout(false);
        }

        private ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup cmdWatchFolder;
        private ComponentFactory.Krypton.Toolkit.KryptonDataGridView dataGridView;
    }
}

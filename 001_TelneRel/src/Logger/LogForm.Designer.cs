using System.Drawing;

namespace TelneRel.Logger
{
    partial class LogForm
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
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progetta Windows Form

        /// <summary>
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LogForm));
            this.cmdOpenConfig = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.spitMain = new ComponentFactory.Krypton.Toolkit.KryptonSplitContainer();
            this.tabCalendar = new System.Windows.Forms.TableLayoutPanel();
            this.gFilters = new TelneRel.Logger.GroupFilters();
            this.gCalendar = new TelneRel.Logger.GroupCalendar();
            this.splitGrid = new ComponentFactory.Krypton.Toolkit.KryptonSplitContainer();
            this.gGrid = new TelneRel.Logger.GroupGrid();
            this.gPreview = new TelneRel.Logger.GroupPreview();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.spitMain)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spitMain.Panel1)).BeginInit();
            this.spitMain.Panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.spitMain.Panel2)).BeginInit();
            this.spitMain.Panel2.SuspendLayout();
            this.spitMain.SuspendLayout();
            this.tabCalendar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gFilters)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gFilters.Panel)).BeginInit();
            this.gFilters.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gCalendar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gCalendar.Panel)).BeginInit();
            this.gCalendar.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitGrid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.splitGrid.Panel1)).BeginInit();
            this.splitGrid.Panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitGrid.Panel2)).BeginInit();
            this.splitGrid.Panel2.SuspendLayout();
            this.splitGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gGrid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gGrid.Panel)).BeginInit();
            this.gGrid.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gPreview)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.gPreview.Panel)).BeginInit();
            this.gPreview.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmdOpenConfig
            // 
            this.cmdOpenConfig.ToolTipStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.SuperTip;
            this.cmdOpenConfig.ToolTipTitle = "Find configuration file";
            this.cmdOpenConfig.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.FormRestore;
            this.cmdOpenConfig.UniqueName = "2E8DAB695933461C69BC833D18CA921D";
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.spitMain);
            this.pnlMain.Cursor = System.Windows.Forms.Cursors.Default;
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.Size = new System.Drawing.Size(924, 340);
            this.pnlMain.TabIndex = 0;
            // 
            // spitMain
            // 
            this.spitMain.Cursor = System.Windows.Forms.Cursors.Default;
            this.spitMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.spitMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.spitMain.Location = new System.Drawing.Point(0, 0);
            this.spitMain.Name = "spitMain";
            // 
            // spitMain.Panel1
            // 
            this.spitMain.Panel1.Controls.Add(this.tabCalendar);
            // 
            // spitMain.Panel2
            // 
            this.spitMain.Panel2.Controls.Add(this.splitGrid);
            this.spitMain.SeparatorStyle = ComponentFactory.Krypton.Toolkit.SeparatorStyle.HighProfile;
            this.spitMain.Size = new System.Drawing.Size(924, 340);
            this.spitMain.SplitterDistance = 238;
            this.spitMain.TabIndex = 50;
            // 
            // tabCalendar
            // 
            this.tabCalendar.BackColor = System.Drawing.Color.Transparent;
            this.tabCalendar.ColumnCount = 1;
            this.tabCalendar.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tabCalendar.Controls.Add(this.gFilters, 0, 1);
            this.tabCalendar.Controls.Add(this.gCalendar, 0, 0);
            this.tabCalendar.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabCalendar.Location = new System.Drawing.Point(0, 0);
            this.tabCalendar.Name = "tabCalendar";
            this.tabCalendar.RowCount = 2;
            this.tabCalendar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 213F));
            this.tabCalendar.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tabCalendar.Size = new System.Drawing.Size(238, 340);
            this.tabCalendar.TabIndex = 49;
            // 
            // gFilters
            // 
            this.gFilters.AllowButtonSpecToolTips = true;
            this.gFilters.ApplicationFiltersEnabled = true;
            this.gFilters.AutoCollapseArrow = false;
            this.gFilters.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gFilters.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary;
            this.gFilters.HeaderVisibleSecondary = false;
            this.gFilters.Location = new System.Drawing.Point(0, 213);
            this.gFilters.Margin = new System.Windows.Forms.Padding(0);
            this.gFilters.Name = "gFilters";
            this.gFilters.Size = new System.Drawing.Size(238, 127);
            this.gFilters.TabIndex = 49;
            this.gFilters.TypeFiltersEnabled = true;
            this.gFilters.ValuesPrimary.Heading = "Filters";
            this.gFilters.ValuesPrimary.Image = ((System.Drawing.Image)(resources.GetObject("gFilters.ValuesPrimary.Image")));
            this.gFilters.ValuesSecondary.Heading = "Filter Log File for Log Types";
            this.gFilters.FilterItemClick += new GroupFilters.FilterItemClickHandler(Filters_ItemCheck);
            // 
            // gCalendar
            // 
            this.gCalendar.AllowButtonSpecToolTips = true;
            this.gCalendar.AutoCollapseArrow = false;
            this.gCalendar.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gCalendar.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary;
            this.gCalendar.HeaderVisibleSecondary = false;
            this.gCalendar.Location = new System.Drawing.Point(0, 0);
            this.gCalendar.Margin = new System.Windows.Forms.Padding(0);
            this.gCalendar.Name = "gCalendar";
            this.gCalendar.Size = new System.Drawing.Size(238, 213);
            this.gCalendar.TabIndex = 50;
            this.gCalendar.ValuesPrimary.Heading = "Calendar";
            this.gCalendar.ValuesPrimary.Image = null;
            this.gCalendar.CalendarDateChanged += new GroupCalendar.CalendarDateChangedHandler(calendarLog_DateChanged);
            this.gCalendar.CalendarFindingDateProgress += new GroupCalendar.CalendarFindingDateProgressHandler(Calendar_CalendarFindingDateProgress);
            // 
            // splitGrid
            // 
            this.splitGrid.Cursor = System.Windows.Forms.Cursors.Default;
            this.splitGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitGrid.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
            this.splitGrid.IsSplitterFixed = true;
            this.splitGrid.Location = new System.Drawing.Point(0, 0);
            this.splitGrid.Name = "splitGrid";
            this.splitGrid.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitGrid.Panel1
            // 
            this.splitGrid.Panel1.Controls.Add(this.gGrid);
            // 
            // splitGrid.Panel2
            // 
            this.splitGrid.Panel2.Controls.Add(this.gPreview);
            this.splitGrid.SeparatorStyle = ComponentFactory.Krypton.Toolkit.SeparatorStyle.HighProfile;
            this.splitGrid.Size = new System.Drawing.Size(681, 340);
            this.splitGrid.SplitterDistance = 258;
            this.splitGrid.TabIndex = 0;
            // 
            // gGrid
            // 
            this.gGrid.AllowButtonSpecToolTips = true;
            this.gGrid.AutoCollapseArrow = false;
            this.gGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gGrid.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary;
            this.gGrid.HeaderVisibleSecondary = false;
            this.gGrid.IsLimited = false;
            this.gGrid.Limit = 5000;
            this.gGrid.Location = new System.Drawing.Point(0, 0);
            this.gGrid.Margin = new System.Windows.Forms.Padding(0);
            this.gGrid.Name = "gGrid";
            this.gGrid.Size = new System.Drawing.Size(681, 258);
            this.gGrid.TabIndex = 51;
            this.gGrid.ValuesPrimary.Heading = "Log";
            this.gGrid.ValuesPrimary.Image = null;
            this.gGrid.GridCellChanged += new TelneRel.Logger.GroupGrid.GridCellChangedHandler(Grid_GridCellChanged);
            this.gGrid.GridFillingProgress += new GroupGrid.GridFillingProgressHandler(Grid_GridFillingProgress);
            this.gGrid.GridNeedRefresh += new GroupGrid.GridNeedRefreshHandler(Grid_GridNeedRefresh);
            // 
            // gPreview
            // 
            this.gPreview.AllowButtonSpecToolTips = true;
            this.gPreview.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gPreview.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary;
            this.gPreview.HeaderVisibleSecondary = false;
            this.gPreview.Location = new System.Drawing.Point(0, 0);
            this.gPreview.LogFile = "";
            this.gPreview.Name = "gPreview";
            this.gPreview.Preview = "";
            this.gPreview.Size = new System.Drawing.Size(681, 77);
            this.gPreview.TabIndex = 50;
            this.gPreview.ValuesPrimary.Heading = "Show Logs";
            this.gPreview.ValuesPrimary.Image = ((System.Drawing.Image)(resources.GetObject("gPreview.ValuesPrimary.Image")));
            // 
            // LogForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(924, 340);
            this.Controls.Add(this.pnlMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Name = "LogForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Logs";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(LogForm_FormClosing);
            this.Load += new System.EventHandler(LogForm_Load);
            this.Resize += new System.EventHandler(LogForm_Resize);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.spitMain.Panel1)).EndInit();
            this.spitMain.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.spitMain.Panel2)).EndInit();
            this.spitMain.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.spitMain)).EndInit();
            this.spitMain.ResumeLayout(false);
            this.tabCalendar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gFilters.Panel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gFilters)).EndInit();
            this.gFilters.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gCalendar.Panel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gCalendar)).EndInit();
            this.gCalendar.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitGrid.Panel1)).EndInit();
            this.splitGrid.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitGrid.Panel2)).EndInit();
            this.splitGrid.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitGrid)).EndInit();
            this.splitGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gGrid.Panel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gGrid)).EndInit();
            this.gGrid.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gPreview.Panel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.gPreview)).EndInit();
            this.gPreview.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
        private ComponentFactory.Krypton.Toolkit.ButtonSpecAny cmdOpenConfig;
        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonSplitContainer spitMain;
        private ComponentFactory.Krypton.Toolkit.KryptonSplitContainer splitGrid;
        private System.Windows.Forms.TableLayoutPanel tabCalendar;
        private GroupPreview gPreview;
        private GroupFilters gFilters;
        private GroupCalendar gCalendar;
        private GroupGrid gGrid;
    }
}

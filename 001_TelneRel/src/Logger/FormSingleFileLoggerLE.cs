/*
 * Dialog that shows log entries in a read-only grid beneath a row of filter check boxes. The
 * constructor builds the controls and then registers their captions with the translator. Assigning
 * Logger and clicking the Refresh header button both go through RefreshGrid, which clears the grid
 * and redraws it.
 */
using System;
using TelneRel;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using System.Collections.Generic;

namespace TelneRel.Logger
{
    internal class FormSingleFileLoggerLE : ComponentFactory.Krypton.Toolkit.KryptonForm
    {
        private AbstractLogger _Logger;
        private KryptonButton cmdOk;
        private KryptonHeaderGroup groupFilters;
        private KryptonCheckBox cmdHideError;
        private KryptonCheckBox chkHideInfo;
        private KryptonCheckBox cmdHideNone;
        private ButtonSpecHeaderGroup cmdRefreshGrid;
        private KryptonHeaderGroup groupDetails;
        private KryptonDataGridView gridLogs;
        private KryptonPanel kryptonPanel;
        private System.ComponentModel.IContainer components = null;


        /// <summary>
        /// InitializeComponent must run first, because the delegates registered next write to the
        /// controls it creates.
        /// </summary>
        public FormSingleFileLoggerLE()
        {
            InitializeComponent();
            InitializeLanguage();
        }
        private void InitializeLanguage()
        {
            // Each Push pairs a setter for one caption with that caption's default text. The
            // setter writes Translator.Instance.T of whatever text it receives.
            TelneRel.Translator.Instance.Push(delegate(string x) { cmdOk.Values.Text = Translator.Instance.T(x); }, "&Ok");
            TelneRel.Translator.Instance.Push(delegate(string x) { groupFilters.ValuesPrimary.Heading = Translator.Instance.T(x); }, "Filters");
            TelneRel.Translator.Instance.Push(delegate(string x) { cmdHideError.Values.Text = Translator.Instance.T(x); }, "Hide \"Error\"");
            TelneRel.Translator.Instance.Push(delegate(string x) { chkHideInfo.Values.Text = Translator.Instance.T(x); }, "Hide \"Info\"");
            TelneRel.Translator.Instance.Push(delegate(string x) { cmdHideNone.Values.Text = Translator.Instance.T(x); }, "Hide \"none\"");
            TelneRel.Translator.Instance.Push(delegate(string x) {cmdRefreshGrid.Text = Translator.Instance.T(x);}, "Refresh");
            TelneRel.Translator.Instance.Push(delegate(string x) { groupDetails.ValuesPrimary.Heading = Translator.Instance.T(x); }, "Data logs");
            TelneRel.Translator.Instance.Push(delegate(string x) { this.Text = Translator.Instance.T(x); }, "Logs...");

        }
        /// <summary>
        /// Write-only: setting it stores the logger and refreshes the grid at once.
        /// </summary>
        public AbstractLogger Logger
        {
            set
            {
                _Logger = value;
                RefreshGrid();
            }
        }

        /// <summary>
        /// The data source is cleared before the null check, so a null logger leaves the grid
        /// empty.
        /// </summary>
        private void RefreshGrid()
        {
            this.gridLogs.DataSource = null;
            this.gridLogs.Refresh();
            if (_Logger == null) return;
        }

        private void cmdRefreshGrid_Click(object sender, EventArgs e)
        {
            RefreshGrid();
        }
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Layout stays suspended while controls are added and docked, then resumes. cmdOk carries
        /// DialogResult.OK, so it closes the form when it is shown modally.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmdOk = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.groupFilters = new ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup();
            this.cmdHideError = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideInfo = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.cmdHideNone = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.cmdRefreshGrid = new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.groupDetails = new ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup();
            this.gridLogs = new ComponentFactory.Krypton.Toolkit.KryptonDataGridView();
            this.kryptonPanel = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            ((System.ComponentModel.ISupportInitialize)(this.groupFilters)).BeginInit();
            this.groupFilters.Panel.SuspendLayout();
            this.groupFilters.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupDetails)).BeginInit();
            this.groupDetails.Panel.SuspendLayout();
            this.groupDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.gridLogs)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanel)).BeginInit();
            this.kryptonPanel.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmdOk
            // 
            this.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.cmdOk.Location = new System.Drawing.Point(300, 314);
            this.cmdOk.Name = "cmdOk";
            this.cmdOk.Size = new System.Drawing.Size(90, 25);
            this.cmdOk.TabIndex = 0;
            this.cmdOk.Values.Text = "&Ok";
            // 
            // groupFilters
            // 
            this.groupFilters.Dock = System.Windows.Forms.DockStyle.Top;
            this.groupFilters.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Form;
            this.groupFilters.HeaderVisibleSecondary = false;
            this.groupFilters.Location = new System.Drawing.Point(0, 0);
            this.groupFilters.Name = "groupFilters";
            this.groupFilters.Panel.Controls.Add(this.cmdHideError);
            this.groupFilters.Panel.Controls.Add(this.chkHideInfo);
            this.groupFilters.Panel.Controls.Add(this.cmdHideNone);
            this.groupFilters.Size = new System.Drawing.Size(646, 65);
            this.groupFilters.TabIndex = 1;
            this.groupFilters.ValuesPrimary.Heading = "Filters";
            this.groupFilters.ValuesPrimary.Image = null;
            // 
            // cmdHideError
            // 
            this.cmdHideError.Location = new System.Drawing.Point(175, 3);
            this.cmdHideError.Name = "cmdHideError";
            this.cmdHideError.Size = new System.Drawing.Size(88, 20);
            this.cmdHideError.TabIndex = 0;
            this.cmdHideError.Values.Text = "Hide \"Error\"";
            // 
            // chkHideInfo
            // 
            this.chkHideInfo.Location = new System.Drawing.Point(306, 3);
            this.chkHideInfo.Name = "chkHideInfo";
            this.chkHideInfo.Size = new System.Drawing.Size(83, 20);
            this.chkHideInfo.TabIndex = 0;
            this.chkHideInfo.Values.Text = "Hide \"Info\"";
            // 
            // cmdHideNone
            // 
            this.cmdHideNone.Location = new System.Drawing.Point(11, 3);
            this.cmdHideNone.Name = "cmdHideNone";
            this.cmdHideNone.Size = new System.Drawing.Size(90, 20);
            this.cmdHideNone.TabIndex = 0;
            this.cmdHideNone.Values.Text = "Hide \"none\"";
            // 
            // cmdRefreshGrid
            // 
            this.cmdRefreshGrid.Text = "Refresh";
            this.cmdRefreshGrid.UniqueName = "C8D7B61490D6424414A9EDF87B18FD74";
            this.cmdRefreshGrid.Click += new System.EventHandler(this.cmdRefreshGrid_Click);
            // 
            // groupDetails
            // 
            this.groupDetails.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup[] {
            this.cmdRefreshGrid});
            this.groupDetails.Dock = System.Windows.Forms.DockStyle.Top;
            this.groupDetails.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Form;
            this.groupDetails.HeaderVisibleSecondary = false;
            this.groupDetails.Location = new System.Drawing.Point(0, 65);
            this.groupDetails.Name = "groupDetails";
            this.groupDetails.Panel.Controls.Add(this.gridLogs);
            this.groupDetails.Size = new System.Drawing.Size(646, 243);
            this.groupDetails.TabIndex = 2;
            this.groupDetails.ValuesPrimary.Heading = "Data logs";
            this.groupDetails.ValuesPrimary.Image = null;
            // 
            // gridLogs
            // 
            this.gridLogs.AllowUserToAddRows = false;
            this.gridLogs.AllowUserToDeleteRows = false;
            this.gridLogs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gridLogs.Location = new System.Drawing.Point(0, 0);
            this.gridLogs.Name = "gridLogs";
            this.gridLogs.ReadOnly = true;
            this.gridLogs.Size = new System.Drawing.Size(644, 220);
            this.gridLogs.TabIndex = 0;
            // 
            // kryptonPanel
            // 
            this.kryptonPanel.Controls.Add(this.groupDetails);
            this.kryptonPanel.Controls.Add(this.groupFilters);
            this.kryptonPanel.Controls.Add(this.cmdOk);
            this.kryptonPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.kryptonPanel.Location = new System.Drawing.Point(0, 0);
            this.kryptonPanel.Name = "kryptonPanel";
            this.kryptonPanel.Size = new System.Drawing.Size(646, 351);
            this.kryptonPanel.TabIndex = 0;
            // 
            // FormSingleFileLoggerLE
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(646, 351);
            this.Controls.Add(this.kryptonPanel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "FormSingleFileLoggerLE";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Logs ...";
            this.TextExtra = "by Taltavio Technology";
            this.groupFilters.Panel.ResumeLayout(false);
            this.groupFilters.Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupFilters)).EndInit();
            this.groupFilters.ResumeLayout(false);
            this.groupDetails.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.groupDetails)).EndInit();
            this.groupDetails.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.gridLogs)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.kryptonPanel)).EndInit();
            this.kryptonPanel.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #region Windows Form Designer generated code
        #endregion
    }

}

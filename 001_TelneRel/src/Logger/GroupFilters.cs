/*
 * Filters a list of STRUCT_Log rows by log type, by application name and by message text, inside a
 * Krypton header group. Initialize stores the rows, marshalling onto the UI thread, fills the
 * application list with their distinct application names and clears the search box. A check change
 * in either list, or Enter in the search box, runs autoFilters. autoFilters keeps rows that pass
 * all three filters and hands them to FilterItemClick subscribers. The search text is split into
 * quoted phrases and words with optional % or * wildcards, and a message passes if any one of them
 * matches.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TelneRel.Controls;

namespace TelneRel.Logger
{
    public class GroupFilters : ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup
    {
        /// <summary>
        /// Rows from the last Initialize call; every filtering pass starts again from this full
        /// list.
        /// </summary>
        private List<STRUCT_Log> _slLogRow;                 // All Log Rows

        private System.Windows.Forms.TableLayoutPanel tabFilters;
        private TelneRel.Logger.LogFilter listFilters;
        private TelneRel.Controls.CheckedListBox listApplications;
        private TelneRel.Forms.Controls.ShadowTextBox txtSearch;

        public event FilterItemClickHandler FilterItemClick;

        public bool TypeFiltersEnabled
        {
            get { return (this.listFilters == null) ? false : this.listFilters.Enabled; }
            set
            {
                if (this.listFilters == null) return;
                this.listFilters.Enabled = value;
            }
        }

        public bool ApplicationFiltersEnabled
        {
            get { return (this.listApplications == null) ? false : this.listApplications.Enabled; }
            set
            {
                if (this.listApplications == null) return;
                this.listApplications.Enabled = value;
            }
        }

        public ENUM_LogType TypeFilters
        { 
            // Gives ENUM_LogType.NONE while the type list does not exist.
            get { return this.listFilters == null ? ENUM_LogType.NONE : this.listFilters.CheckedFilters; }
            set
            {
                if (this.listFilters == null) return;
                if (this.listFilters.CheckedFilters == value) return;
                this.listFilters.CheckedFilters = value;
            }
        }

        public List<string> ApplicationFilters
        {
            // Gives an empty list while the control is absent, so filtering then keeps no rows.
            get { return (listApplications == null) ? (new List<string>()) : listApplications.CheckedListItems; }
        }

        private System.ComponentModel.IContainer components = null;
        public GroupFilters()
        {
            InitializeComponent();

            // Initialize language
            InitializeLanguage();
        }

        private void InitializeLanguage()
        {
            Translator.Instance.Push<string>(x => { this.ValuesPrimary.Heading = Translator.Instance.T(x); }, "Filters");
            Translator.Instance.Push<string>(x => { this.ValuesSecondary.Heading = Translator.Instance.T(x); }, "Filter Log File for Log Types");
            Translator.Instance.Push<string>(x => { this.txtSearch.ShadowText = Translator.Instance.T(x); }, "Message text filter...");
        }

        public void CheckAllTypeFilters()
        {
            if (this.listFilters == null) return;
            this.listFilters.CheckAll();
        }
        public void CheckAllApplicationFilters()
        {
            if (this.listApplications == null) return;
            this.listApplications.CheckAll();
        }

        public delegate void FilterItemClickHandler(List<STRUCT_Log> logs);

        private delegate void InitializeCallback(List<STRUCT_Log> logs);
        public void Initialize(List<STRUCT_Log> logs)
        {
            // Invoke blocks the calling thread until the UI thread has run Initialize.
            if (this.InvokeRequired)
            {
                InitializeCallback icb = new InitializeCallback(Initialize);
                this.Invoke(icb, new object[] { logs });
                icb = null;
                return;
            }

            // For updates...
            this.listApplications.Items.Clear();

            // Set
            this._slLogRow = logs;
            if (logs == null) return;

            // Load messages
            List<String> messages = logs.Select(type => type.Application).Distinct().ToList();
            if (messages != null) this.listApplications.AddItems(messages);
            messages = null;

            // Clean up search box...
            this.txtSearch.Text = string.Empty;

            // Update the view
            if( ! this.listFilters.AreAllChecked() ) autoFilters();
        }

        /*
         * Apply checkbox filters in list box for application names
         */
        private void autoFilters()
        {
            if (FilterItemClick == null) return;
            if (_slLogRow == null) return;
            if (this.ApplicationFilters == null) return;

            // The control stays disabled while filtering and is re-enabled in finally, even when
            // filtering or a subscriber throws.
            this.Enabled = false;
            List<STRUCT_Log> logs = null;
            try
            {
                // Get specific log based on...
                logs = _slLogRow.Where(l => ((l.LogType & TypeFilters) > 0) && ApplicationFilters.Contains(l.Application) && ApplySearch(l.Message)).ToList();

                // Select log
                if (FilterItemClick != null)
                    FilterItemClick(logs);
            }
            catch { logs = null; }
            finally
            {
                logs = null;
                this.Enabled = true;
            }
        }

        /*
         * Check if Logger message has search filter or not
         */
        private bool ApplySearch(string message)
        {
            if (this.txtSearch == null) return true;
            if (string.IsNullOrEmpty(this.txtSearch.Text)) return true;
            // An empty search box or an empty message lets the row through.
            if (string.IsNullOrEmpty(message)) return true;

            string search = this.txtSearch.Text.Trim();
            if (string.IsNullOrEmpty(search)) return true;

            // Got filters...check them out
            List<string> filters = new List<string>();

            // Quote words...
            if (search.Contains("\""))
            {
                // Remove quote words...
                System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex("\"(.+?)\"");
                // Non-greedy, so `"disk full" error` yields the phrase disk full and leaves "
                // error" for word splitting.
                System.Text.RegularExpressions.MatchCollection m = r.Matches(search);
                if (m != null && m.Count > 0)
                {
                    foreach (System.Text.RegularExpressions.Match match in m)
                    {
                        if (match == null || !match.Success || match.Groups == null || match.Groups.Count < 2) continue;
                        filters.Add(match.Groups[1].Value);
                        // Replace removes every occurrence of the quoted text, so a repeated
                        // phrase is collected only once.
                        search = search.Replace(match.Value, "");
                    }
                    m = null;
                }
                r = null;
            }

            // Add every space word
            string[] sSpaces = search.Split(new char[] { ' ', '+' }, StringSplitOptions.RemoveEmptyEntries);
            if (sSpaces != null && sSpaces.Length > 0) filters.AddRange(sSpaces);
            sSpaces = null;            

            // Now run through the filters
            if (!(filters.Count > 0)) return true;
            // Filters are ORed: the first match returns true, and false comes only when none
            // matches.
            foreach (string f in filters)
            {
                if (string.IsNullOrEmpty(f)) continue;

                // LIKE '%...%'
                if ((f.StartsWith("%") | f.StartsWith("*")) && (f.EndsWith("%") | f.EndsWith("*")))
                {
                    // Every % and * is stripped, including interior ones, so *fail* becomes a
                    // case-sensitive contains test for fail.
                    string ss = f.Replace("%", string.Empty).Replace("*", string.Empty);
                    if (message.Contains(ss)) return true;
                }
                // LIKE '%...'
                else if (f.StartsWith("%") | f.StartsWith("*"))
                {
                    string ss = f.Replace("%", string.Empty).Replace("*", string.Empty);
                    if (message.EndsWith(ss)) return true;
                }
                // LIKE '...%'
                else if (f.EndsWith("%") | f.EndsWith("*"))
                {
                    string ss = f.Replace("%", string.Empty).Replace("*", string.Empty);
                    if (message.StartsWith(ss)) return true;
                }
                // REGEX: Is it matching?
                else
                {
                    // The word is inserted into the pattern as it stands, so characters like . or
                    // ( act as regex syntax. err does not match error but does match "err:". An
                    // invalid pattern throws, and autoFilters then swallows the exception.
                    if (System.Text.RegularExpressions.Regex.IsMatch(message, @"\b" + f + @"\b")) return true;
                }
            }
            filters = null;
            return false;
        }

        /*
         * DEVICES LOG: FILTER BY SELECTED TYPE
         */
        private void listFilters_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // Every check change reapplies all three filters, not only the one that changed.
            // Deferred so the new check state is in place before filtering.
            if (this.IsHandleCreated) this.BeginInvoke(new MethodInvoker(autoFilters));
            else autoFilters();
        }

        /*
         * DEVICES LOG: FILTER BY SELECTED APP
         */
        private void listApplications_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            // Deferred like the type list, so the new check state is in place before filtering.
            if (this.IsHandleCreated) this.BeginInvoke(new MethodInvoker(autoFilters));
            else autoFilters();
        }

        /*
         * ENTER KEY FOR SEARCH
         */
        private void txtSearch_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Only Enter, character 13, triggers filtering; other keys type normally.
            if (e.KeyChar != (char)13) return;

            // Marking the key handled keeps the multiline box from inserting a line break.
            e.Handled = true;
            autoFilters();
        }

        #region DWING_EMULATORS
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Disposes the designer container only on an explicit dispose, then lets the base
            // group release the rest.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GroupFilters));
            this.tabFilters = new System.Windows.Forms.TableLayoutPanel();
            this.listFilters = new TelneRel.Logger.LogFilter();
            this.listApplications = new TelneRel.Controls.CheckedListBox();
            this.txtSearch = new TelneRel.Forms.Controls.ShadowTextBox();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.tabFilters.SuspendLayout();
            this.Panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // FiltersHeaderGroup
            // 
            this.AllowButtonSpecToolTips = true;
            this.AutoCollapseArrow = false;
            this.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Primary;
            this.HeaderVisibleSecondary = false;
            this.Location = new System.Drawing.Point(0, 0);
            this.Margin = new System.Windows.Forms.Padding(0);
            this.Name = "FiltersHeaderGroup";
            // 
            // FiltersHeaderGroup.Panel
            // 
            this.Panel.Controls.Add(this.tabFilters);
            this.Size = new System.Drawing.Size(150, 150);
            this.TabIndex = 49;
            this.ValuesPrimary.Heading = "Filters";
            this.ValuesPrimary.Image = ((System.Drawing.Image)(resources.GetObject("FiltersHeaderGroup.ValuesPrimary.Image")));
            this.ValuesSecondary.Heading = "Filter Log File for Log Types";
            // 
            // tabFilters
            // 
            this.tabFilters.BackColor = System.Drawing.Color.Transparent;
            this.tabFilters.ColumnCount = 1;
            this.tabFilters.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tabFilters.Controls.Add(this.listFilters, 0, 0);
            this.tabFilters.Controls.Add(this.listApplications, 0, 1);
            this.tabFilters.Controls.Add(this.txtSearch, 0, 2);
            this.tabFilters.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabFilters.Location = new System.Drawing.Point(0, 0);
            this.tabFilters.Name = "tabFilters";
            this.tabFilters.RowCount = 3;
            this.tabFilters.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tabFilters.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tabFilters.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23F));
            this.tabFilters.Size = new System.Drawing.Size(148, 127);
            this.tabFilters.TabIndex = 1;
            // 
            // listFilters
            // 
            this.listFilters.CheckOnClick = true;
            this.listFilters.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listFilters.Location = new System.Drawing.Point(0, 0);
            this.listFilters.Margin = new System.Windows.Forms.Padding(0);
            this.listFilters.Name = "listFilters";
            this.listFilters.Size = new System.Drawing.Size(148, 63);
            this.listFilters.TabIndex = 2;
            this.listFilters.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.listFilters_ItemCheck);
            // 
            // listApplications
            // 
            this.listApplications.CheckOnClick = true;
            this.listApplications.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listApplications.Location = new System.Drawing.Point(0, 63);
            this.listApplications.Margin = new System.Windows.Forms.Padding(0);
            this.listApplications.Name = "listApplications";
            this.listApplications.Size = new System.Drawing.Size(148, 64);
            this.listApplications.TabIndex = 3;
            this.listApplications.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.listApplications_ItemCheck);
            // 
            // txtSearch
            // 
            this.txtSearch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtSearch.Location = new System.Drawing.Point(0, 0);
            this.txtSearch.Margin = new System.Windows.Forms.Padding(0);
            this.txtSearch.Multiline = true;
            this.txtSearch.Name = "txtSearch";
            this.txtSearch.ShadowColor = System.Drawing.Color.DarkGray;
            this.txtSearch.ShadowText = "Message text filter...";
            this.txtSearch.Size = new System.Drawing.Size(100, 23);
            this.txtSearch.TabIndex = 4;
            this.txtSearch.Text = "";
            this.txtSearch.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtSearch_KeyPress);
            // 
            // GroupFilters
            // 
            this.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.tabFilters.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        #endregion DWING_EMULATORS
    }
}

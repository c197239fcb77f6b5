using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel;
using TelneRel.WCF;

namespace RESTfulAPITool
{
    /// <summary>
    /// The tool's window: the operations of a REST contract, the chosen one's URL parameters,
    /// format, additional query parameters and request body, the URL they make, the call's reply,
    /// and the history of the calls made for the caller.
    /// </summary>
    public class frmMain : KryptonForm
    {
        private readonly Type interfaceType;
        private readonly string baseUrl;
        private Settings settings;
        private ReflectionManager rm;
        private List<RESTOperation> history;
        private OperationDataContract current;

        private readonly KryptonListBox lstOperations = new KryptonListBox { Dock = DockStyle.Fill, FormattingEnabled = true };
        private readonly KryptonListBox lstHistory = new KryptonListBox { Dock = DockStyle.Fill, FormattingEnabled = true };
        private readonly KryptonDataGridView gridParameters = Grid(false);
        private readonly KryptonDataGridView gridAdditional = Grid(true);
        private readonly KryptonComboBox cboFormat = new KryptonComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Dock = DockStyle.Top };
        private readonly KryptonTextBox txtBody = new KryptonTextBox { Multiline = true, Dock = DockStyle.Fill, ScrollBars = ScrollBars.Vertical };
        private readonly KryptonTextBox txtUrl = new KryptonTextBox { ReadOnly = true, Dock = DockStyle.Fill };
        private readonly KryptonButton cmdCall = new KryptonButton { Text = "Call", Dock = DockStyle.Right, Width = 90 };
        private readonly KryptonRichTextBox txtReply = new KryptonRichTextBox { ReadOnly = true, Dock = DockStyle.Fill };

        public frmMain(Type interfaceType, string baseUrl)
        {
            this.interfaceType = interfaceType;
            this.baseUrl = baseUrl;
            InitializeComponent();
        }

        private static KryptonDataGridView Grid(bool editableKeys)
        {
            KryptonDataGridView grid = new KryptonDataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = editableKeys, RowHeadersVisible = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
            grid.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Parameter", ReadOnly = !editableKeys });
            grid.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = "Value" });
            return grid;
        }

        private static KryptonHeaderGroup Group(string title, Control content)
        {
            KryptonHeaderGroup group = new KryptonHeaderGroup { Dock = DockStyle.Fill, HeaderVisibleSecondary = false };
            group.ValuesPrimary.Heading = title;
            group.Panel.Controls.Add(content);
            return group;
        }

        private void InitializeComponent()
        {
            Icon = Properties.Resources.rest;
            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 3, RowCount = 3 };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 30));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 35));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 35));
            table.RowStyles.Add(new RowStyle(SizeType.Percent, 40));
            table.RowStyles.Add(new RowStyle(SizeType.Absolute, 60));
            table.RowStyles.Add(new RowStyle(SizeType.Percent, 60));
            Panel format = new Panel { Dock = DockStyle.Fill };
            format.Controls.Add(gridParameters);
            format.Controls.Add(cboFormat);
            Panel url = new Panel { Dock = DockStyle.Fill };
            url.Controls.Add(txtUrl);
            url.Controls.Add(cmdCall);
            table.Controls.Add(Group("Operations", lstOperations), 0, 0);
            table.Controls.Add(Group("URL parameters and format", format), 1, 0);
            table.Controls.Add(Group("Additional parameters", gridAdditional), 2, 0);
            table.Controls.Add(Group("URL", url), 0, 1);
            table.SetColumnSpan(table.GetControlFromPosition(0, 1), 3);
            table.Controls.Add(Group("History", lstHistory), 0, 2);
            table.Controls.Add(Group("Request body", txtBody), 1, 2);
            table.Controls.Add(Group("Reply", txtReply), 2, 2);
            Controls.Add(table);

            KryptonComboBox formats = cboFormat;
            EnumDescription.FillEnumCombo(ref formats, typeof(HttpFormat), true);
            lstOperations.SelectedIndexChanged += (s, e) => SelectOperation(lstOperations.SelectedItem as OperationDataContract);
            lstHistory.SelectedIndexChanged += (s, e) => Fill(lstHistory.SelectedItem as RESTOperation);
            lstOperations.Format += (s, e) => e.Value = EnumDescription.GetDescription(((OperationDataContract)e.ListItem).Method) + "  " + ((OperationDataContract)e.ListItem).OriginalUriPath;
            lstHistory.Format += (s, e) => e.Value = ((RESTOperation)e.ListItem).AbsoluteUrl;
            cboFormat.SelectedIndexChanged += (s, e) => UpdateUrl();
            gridParameters.CellEndEdit += (s, e) => UpdateUrl();
            gridAdditional.CellEndEdit += (s, e) => UpdateUrl();
            gridAdditional.UserDeletedRow += (s, e) => UpdateUrl();
            cmdCall.Click += (s, e) => Call();
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            settings = new Settings();
            settings.Load();
            StartPosition = FormStartPosition.Manual;
            Bounds = new Rectangle(settings.MainFormX, settings.MainFormY, settings.MainFormWidth, settings.MainFormHeight);
            if (settings.MainFormMaximized) WindowState = FormWindowState.Maximized;
            Text = Program.AppName + " - " + Program.AppNameCaller + " - " + baseUrl;
            history = settings.LoadHistory() ?? new List<RESTOperation>();
            lstHistory.Items.AddRange(history.Cast<object>().ToArray());

            rm = new ReflectionManager(baseUrl);
            if (!rm.Load(interfaceType))
                txtReply.Text = "The type " + interfaceType.FullName + " is no REST service contract.";
            lstOperations.Items.AddRange(rm.Operations.Cast<object>().ToArray());
            if (lstOperations.Items.Count > 0) lstOperations.SelectedIndex = 0;
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            Rectangle bounds = WindowState == FormWindowState.Normal ? Bounds : RestoreBounds;
            settings.MainFormMaximized = WindowState == FormWindowState.Maximized;
            settings.MainFormX = bounds.X;
            settings.MainFormY = bounds.Y;
            settings.MainFormWidth = bounds.Width;
            settings.MainFormHeight = bounds.Height;
            settings.Save();
            settings.SaveHistory(history);
            base.OnFormClosing(e);
        }

        private void SelectOperation(OperationDataContract op)
        {
            if (op == null) return;
            OperationDataContract clone = (OperationDataContract)op.Clone();
            clone.Format = settings.DefaultHttpFormat;
            Fill(new RESTOperation(clone, string.Empty, new Dictionary<string, string>()));
        }

        /// <summary>Shows an operation with its parameter values, format and additional parameters.</summary>
        private void Fill(RESTOperation entry)
        {
            if (entry == null || entry.Operation == null) return;
            current = (OperationDataContract)entry.Operation.Clone();
            gridParameters.Rows.Clear();
            if (current.Parameters != null)
                foreach (KeyValuePair<string, string> p in current.Parameters) gridParameters.Rows.Add(p.Key, p.Value);
            gridAdditional.Rows.Clear();
            if (entry.AdditionalParameters != null)
                foreach (KeyValuePair<string, string> p in entry.AdditionalParameters) gridAdditional.Rows.Add(p.Key, p.Value);
            cboFormat.SelectedItem = EnumDescription.GetDescription(current.Format);
            UpdateUrl();
        }

        private static Dictionary<string, string> Read(DataGridView grid)
        {
            Dictionary<string, string> values = new Dictionary<string, string>();
            foreach (DataGridViewRow row in grid.Rows)
            {
                string key = Convert.ToString(row.Cells[0].Value);
                if (!row.IsNewRow && !string.IsNullOrEmpty(key)) values[key] = Convert.ToString(row.Cells[1].Value);
            }
            return values;
        }

        /// <summary>The contract's URL for the operation as filled in, followed by the additional parameters.</summary>
        private string UpdateUrl()
        {
            if (current == null) return string.Empty;
            current.Parameters = Read(gridParameters);
            if (cboFormat.SelectedItem != null)
                current.Format = (HttpFormat)EnumDescription.GetValue(typeof(HttpFormat), Convert.ToString(cboFormat.SelectedItem));
            StringBuilder url = new StringBuilder(rm.ToURL(current));
            foreach (KeyValuePair<string, string> p in Read(gridAdditional))
                url.Append(url.ToString().Contains(OperationDataContract.OperationSep) ? OperationDataContract.AddParameter : OperationDataContract.OperationSep)
                   .Append(Uri.EscapeDataString(p.Key)).Append('=').Append(Uri.EscapeDataString(p.Value));
            txtUrl.Text = url.ToString();
            return txtUrl.Text;
        }

        /// <summary>Calls the URL; the reply is shown when it comes, and the call goes into the history unless an equal one is there.</summary>
        private void Call()
        {
            if (current == null) return;
            string url = UpdateUrl();
            byte[] body = txtBody.Text.Length > 0 ? Encoding.UTF8.GetBytes(txtBody.Text) : null;
            RESTOperation entry = new RESTOperation((OperationDataContract)current.Clone(), url, Read(gridAdditional));
            if (!history.Any(h => h.CompareTo(entry) == 0))
            {
                history.Add(entry);
                lstHistory.Items.Add(entry);
            }
            txtReply.Text = "...";
            cmdCall.Enabled = false;
            rm.ExecuteAsync(current, url, body, (reply, state) => BeginInvoke(new Action(() =>
            {
                txtReply.Text = reply;
                cmdCall.Enabled = true;
            })), null);
        }
    }
}

using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using ComponentFactory.Krypton.Toolkit;
using SocialHubLibrary;
using TelneRel;

namespace SocialHub
{
    /// <summary>
    /// The hub's main window: the sources, targets and crosses with their commands, the selected
    /// source's incoming messages, the selected target's sent messages, and a log. The hub's setup
    /// is read from settings.xml beside the program at start and written back at close.
    /// </summary>
    public class MainForm : KryptonForm
    {
        private readonly Hub hub;
        private readonly DownloadAttachments downloads = new DownloadAttachments();
        private readonly Timer timer = new Timer { Interval = 1000 };
        private readonly string settingsFile = Path.Combine(Application.StartupPath, "settings.xml");

        private readonly KryptonListBox lstSources = new KryptonListBox { Dock = DockStyle.Fill, FormattingEnabled = true };
        private readonly KryptonListBox lstTargets = new KryptonListBox { Dock = DockStyle.Fill, FormattingEnabled = true };
        private readonly KryptonListBox lstCrosses = new KryptonListBox { Dock = DockStyle.Fill };
        private readonly KryptonListBox lstLog = new KryptonListBox { Dock = DockStyle.Fill };
        private readonly KryptonDataGridView gridIncoming = Grid("Sender", "Body", "ReceivedDatetime", "Sent");
        private readonly KryptonDataGridView gridSent = Grid("Sender", "Body", "SentDatetime", "SourceName");

        public MainForm()
        {
            // Created here, once the form exists, so that the hub hands its events to this thread.
            hub = new Hub();
            Text = "Social Hub";
            ClientSize = new Size(1100, 720);
            StartPosition = FormStartPosition.CenterScreen;
            TableLayoutPanel table = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2, RowCount = 3 };
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 40));
            table.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 60));
            for (int i = 0; i < 3; i++) table.RowStyles.Add(new RowStyle(SizeType.Percent, 33.3f));
            table.Controls.Add(Group("Sources", lstSources, Command("Add", AddSource), Command("Edit", EditSource), Command("Remove", RemoveSource),
                Command("Start", (s, e) => Selected<ISource>(lstSources)?.Start()), Command("Stop", (s, e) => Selected<ISource>(lstSources)?.Stop())), 0, 0);
            table.Controls.Add(Group("Targets", lstTargets, Command("Add", AddTarget), Command("Edit", EditTarget), Command("Remove", RemoveTarget)), 0, 1);
            table.Controls.Add(Group("Crosses", lstCrosses, Command("Add", AddCross), Command("Remove", RemoveCross)), 0, 2);
            table.Controls.Add(Group("Incoming", gridIncoming, Command("Send", SendMessage), Command("Download attachment", DownloadAttachment)), 1, 0);
            table.Controls.Add(Group("Sent", gridSent, Command("Withdraw", Withdraw)), 1, 1);
            table.Controls.Add(Group("Log", lstLog), 1, 2);
            Controls.Add(table);

            lstSources.Format += (s, e) => e.Value = ((ISource)e.ListItem).ToDisplay() + (((ISource)e.ListItem).IsRunning ? "  [running]" : string.Empty);
            lstTargets.Format += (s, e) => e.Value = ((ITarget)e.ListItem).ToDisplay();
            lstSources.SelectedIndexChanged += (s, e) => gridIncoming.DataSource = Selected<ISource>(lstSources)?.Incoming;
            lstTargets.SelectedIndexChanged += (s, e) => gridSent.DataSource = Selected<ITarget>(lstTargets)?.Sent;

            hub.OnMessageArrived += Hub_OnMessageArrived;
            hub.OnMessageTargetSent += (t, m) => Log("Sent by " + t.Name + ": " + m.Sender);
            hub.OnPluignStatusChanged += (p, s) => Log(p.Name + " - " + s);
            hub.OnSourceStarted += s => { Log(s.Name + " started"); RefreshLists(); };
            hub.OnSourceStopped += s => { Log(s.Name + " stopped"); RefreshLists(); };
            downloads.OnEnqueue += mm => Log("Attachment queued: " + mm.Source);
            downloads.OnStarted += (mm, path) => Log("Attachment download started: " + path);
            downloads.OnProgress += (mm, percent) => Log("Attachment download " + percent + "%: " + mm.Source);
            downloads.OnCompleted += (mm, e) => Log("Attachment download " + (e.Error != null ? "failed: " + e.Error.Message : e.Cancelled ? "cancelled" : "completed: " + mm.TargetDownload));
            downloads.OnMessageAlert += (alert, m) => Log(alert);
            timer.Tick += (s, e) => { hub.SourceDispatcher.Timer(false); downloads.Timer(); };
        }

        private static KryptonDataGridView Grid(params string[] columns)
        {
            KryptonDataGridView grid = new KryptonDataGridView { Dock = DockStyle.Fill, AutoGenerateColumns = false, ReadOnly = true, AllowUserToAddRows = false, RowHeadersVisible = false, SelectionMode = DataGridViewSelectionMode.FullRowSelect, MultiSelect = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill };
            foreach (string c in columns)
                grid.Columns.Add(new DataGridViewTextBoxColumn { DataPropertyName = c, HeaderText = c });
            return grid;
        }

        private static KeyValuePair<string, EventHandler> Command(string text, EventHandler click)
        {
            return new KeyValuePair<string, EventHandler>(text, click);
        }

        private static KryptonHeaderGroup Group(string title, Control content, params KeyValuePair<string, EventHandler>[] commands)
        {
            KryptonHeaderGroup group = new KryptonHeaderGroup { Dock = DockStyle.Fill, HeaderVisibleSecondary = false };
            group.ValuesPrimary.Heading = title;
            group.Panel.Controls.Add(content);
            if (commands.Length > 0)
            {
                FlowLayoutPanel bar = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 32 };
                foreach (KeyValuePair<string, EventHandler> c in commands)
                {
                    KryptonButton button = new KryptonButton { Text = c.Key, AutoSize = true };
                    button.Click += c.Value;
                    bar.Controls.Add(button);
                }
                group.Panel.Controls.Add(bar);
            }
            return group;
        }

        private static T Selected<T>(ListBox list) where T : class
        {
            return list.SelectedItem as T;
        }

        private static IMessage SelectedMessage(DataGridView grid)
        {
            return grid.CurrentRow == null ? null : grid.CurrentRow.DataBoundItem as IMessage;
        }

        private void Log(string text)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new Action<string>(Log), text);
                return;
            }
            lstLog.Items.Insert(0, DateTime.Now.ToString("HH:mm:ss") + "  " + text);
            while (lstLog.Items.Count > 500) lstLog.Items.RemoveAt(lstLog.Items.Count - 1);
        }

        private void RefreshLists()
        {
            object source = lstSources.SelectedItem, target = lstTargets.SelectedItem;
            lstSources.Items.Clear();
            lstSources.Items.AddRange(hub.Sources.Cast<object>().ToArray());
            lstTargets.Items.Clear();
            lstTargets.Items.AddRange(hub.Targets.Cast<object>().ToArray());
            lstCrosses.Items.Clear();
            lstCrosses.Items.AddRange(hub.Crosses.Cast<object>().ToArray());
            if (source != null && lstSources.Items.Contains(source)) lstSources.SelectedItem = source;
            if (target != null && lstTargets.Items.Contains(target)) lstTargets.SelectedItem = target;
            gridIncoming.DataSource = Selected<ISource>(lstSources)?.Incoming;
            gridSent.DataSource = Selected<ITarget>(lstTargets)?.Sent;
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (File.Exists(settingsFile))
            {
                try
                {
                    XmlDocument doc = new XmlDocument();
                    doc.Load(settingsFile);
                    new HubXmlSettings { Value = hub }.Set(doc.DocumentElement);
                }
                catch (Exception ex)
                {
                    Log("Settings not read: " + ex.Message);
                }
            }
            foreach (ISource s in hub.Sources) s.Start();
            RefreshLists();
            timer.Start();
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            timer.Stop();
            XmlDocument doc = new XmlDocument();
            doc.AppendChild(new HubXmlSettings { Value = hub }.Get(doc, "SocialHub"));
            doc.Save(settingsFile);
            base.OnFormClosing(e);
        }

        private void Hub_OnMessageArrived(ISource source, IMessage message)
        {
            Log("Message from " + source.Name + ": " + message.Sender);
            if (message.Attachment != null && !downloads.Add(message.Attachment))
                Log("Attachment not queued: " + message.Attachment.Source);
        }

        private static object Choose(IWin32Window owner, string title, IEnumerable<IPlugin> kinds)
        {
            using (KryptonForm dlg = new KryptonForm { Text = title, StartPosition = FormStartPosition.CenterParent, ClientSize = new Size(320, 260) })
            {
                KryptonListBox list = new KryptonListBox { Bounds = new Rectangle(10, 10, 300, 200) };
                list.Items.AddRange(kinds.Cast<object>().ToArray());
                list.Format += (s, e) => e.Value = ((IPlugin)e.ListItem).GetKey();
                KryptonButton ok = new KryptonButton { Text = "OK", DialogResult = DialogResult.OK, Bounds = new Rectangle(125, 222, 90, 28) };
                KryptonButton cancel = new KryptonButton { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(220, 222, 90, 28) };
                list.DoubleClick += (s, e) => dlg.DialogResult = DialogResult.OK;
                dlg.Controls.AddRange(new Control[] { list, ok, cancel });
                return dlg.ShowDialog(owner) == DialogResult.OK ? list.SelectedItem : null;
            }
        }

        private void AddSource(object sender, EventArgs e)
        {
            ISource kind = Choose(this, "Add a source", ReflectionHelper.GetSources()) as ISource;
            ISource source = kind == null ? null : ReflectionHelper.CreateSource(kind.GetType());
            if (source == null || !PluginDialog.Edit(this, source)) return;
            hub.AddSource(source);
            source.Start();
            RefreshLists();
        }

        private void AddTarget(object sender, EventArgs e)
        {
            ITarget kind = Choose(this, "Add a target", ReflectionHelper.GetTargets()) as ITarget;
            ITarget target = kind == null ? null : ReflectionHelper.CreateTarget(kind.GetType());
            if (target == null || !PluginDialog.Edit(this, target)) return;
            hub.AddTarget(target);
            RefreshLists();
        }

        private void EditSource(object sender, EventArgs e)
        {
            ISource source = Selected<ISource>(lstSources);
            if (source != null && PluginDialog.Edit(this, source)) RefreshLists();
        }

        private void EditTarget(object sender, EventArgs e)
        {
            ITarget target = Selected<ITarget>(lstTargets);
            if (target != null && PluginDialog.Edit(this, target)) RefreshLists();
        }

        private void RemoveSource(object sender, EventArgs e)
        {
            hub.RemoveSource(Selected<ISource>(lstSources));
            RefreshLists();
        }

        private void RemoveTarget(object sender, EventArgs e)
        {
            hub.RemoveTarget(Selected<ITarget>(lstTargets));
            RefreshLists();
        }

        private void AddCross(object sender, EventArgs e)
        {
            using (CrossDialog dlg = new CrossDialog(hub.Sources, hub.Targets))
            {
                Cross cross = dlg.ShowDialog(this) == DialogResult.OK ? dlg.GetCross() : null;
                if (cross == null) return;
                hub.AddCross(cross);
                RefreshLists();
            }
        }

        private void RemoveCross(object sender, EventArgs e)
        {
            hub.RemoveCross(Selected<Cross>(lstCrosses));
            RefreshLists();
        }

        private void SendMessage(object sender, EventArgs e)
        {
            ISource source = Selected<ISource>(lstSources);
            IMessage message = SelectedMessage(gridIncoming);
            if (source == null || message == null) return;
            Log("Sent by hand to " + hub.Send(source, message) + " target(s): " + message.Sender);
        }

        private void Withdraw(object sender, EventArgs e)
        {
            ITarget target = Selected<ITarget>(lstTargets);
            if (target == null) return;
            Log(target.Name + (target.WithdrawsMessage() ? ": messages withdrawn" : ": nothing withdrawn"));
        }

        private void DownloadAttachment(object sender, EventArgs e)
        {
            IMessage message = SelectedMessage(gridIncoming);
            if (message == null || message.Attachment == null) return;
            if (!downloads.Download(message.Attachment, true)) Log("Attachment not downloaded: " + message.Attachment.Source);
        }
    }
}

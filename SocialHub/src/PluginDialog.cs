using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using SocialHubLibrary;

namespace SocialHub
{
    /// <summary>
    /// Edits a plugin in its own panel. OK runs the panel's Test and, when it passes, its Get, which
    /// writes the fields back into the plugin; a failed test keeps the dialog open.
    /// </summary>
    public class PluginDialog : KryptonForm
    {
        private readonly Func<bool> _test;
        private readonly Action _get;

        private PluginDialog(Control panel, string title, Func<bool> test, Action get)
        {
            _test = test;
            _get = get;
            Text = title;
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(Math.Max(panel.Width, 320), panel.Height + 40);
            KryptonButton ok = new KryptonButton { Text = "OK", Anchor = AnchorStyles.Bottom | AnchorStyles.Right, Size = new Size(90, 28) };
            KryptonButton cancel = new KryptonButton { Text = "Cancel", DialogResult = DialogResult.Cancel, Anchor = AnchorStyles.Bottom | AnchorStyles.Right, Size = new Size(90, 28) };
            ok.Location = new Point(ClientSize.Width - 190, ClientSize.Height - 34);
            cancel.Location = new Point(ClientSize.Width - 95, ClientSize.Height - 34);
            ok.Click += Ok_Click;
            panel.Location = Point.Empty;
            panel.Size = new Size(ClientSize.Width, ClientSize.Height - 40);
            panel.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            Controls.AddRange(new Control[] { panel, ok, cancel });
            CancelButton = cancel;
        }

        private void Ok_Click(object sender, EventArgs e)
        {
            if (!_test()) return;
            _get();
            DialogResult = DialogResult.OK;
        }

        /// <summary>Edits the source in the panel its assembly holds; false when cancelled or when it has no panel.</summary>
        public static bool Edit(IWin32Window owner, ISource source)
        {
            ISourcePanel panel = SourcePanelFactory.GetSourcePanel(source);
            if (!(panel is Control)) return false;
            using (PluginDialog dlg = new PluginDialog((Control)panel, source.GetKey(), panel.Test, () => panel.GetSource()))
                return dlg.ShowDialog(owner) == DialogResult.OK;
        }

        /// <summary>Edits the target in the ITargetPanel its assembly holds; false when cancelled. A target with no panel keeps its settings.</summary>
        public static bool Edit(IWin32Window owner, ITarget target)
        {
            Type panelType = target.GetType().Assembly.GetTypes()
                .FirstOrDefault(t => !t.IsAbstract && typeof(ITargetPanel).IsAssignableFrom(t) && typeof(Control).IsAssignableFrom(t));
            if (panelType == null) return true;
            ITargetPanel panel = (ITargetPanel)Activator.CreateInstance(panelType);
            panel.SetTarget(target);
            using (PluginDialog dlg = new PluginDialog((Control)panel, target.GetKey(), panel.Test, () => panel.GetTarget()))
                return dlg.ShowDialog(owner) == DialogResult.OK;
        }
    }
}

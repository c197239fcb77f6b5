using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using SocialHubLibrary;

namespace SocialHub
{
    /// <summary>Defines a cross: its source, its targets and whether it carries messages by itself.</summary>
    public class CrossDialog : KryptonForm
    {
        private readonly KryptonComboBox cboSource = new KryptonComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DisplayMember = "Name" };
        private readonly KryptonCheckedListBox lstTargets = new KryptonCheckedListBox { CheckOnClick = true, DisplayMember = "Name" };
        private readonly KryptonCheckBox chkAutomatic = new KryptonCheckBox { Text = "Automatic", Checked = true };

        public CrossDialog(IEnumerable<ISource> sources, IEnumerable<ITarget> targets)
        {
            Text = "Cross";
            StartPosition = FormStartPosition.CenterParent;
            ClientSize = new Size(340, 300);
            cboSource.Items.AddRange(sources.Cast<object>().ToArray());
            if (cboSource.Items.Count > 0) cboSource.SelectedIndex = 0;
            lstTargets.Items.AddRange(targets.Cast<object>().ToArray());
            KryptonButton ok = new KryptonButton { Text = "OK", DialogResult = DialogResult.OK, Size = new Size(90, 28), Location = new Point(150, 262) };
            KryptonButton cancel = new KryptonButton { Text = "Cancel", DialogResult = DialogResult.Cancel, Size = new Size(90, 28), Location = new Point(245, 262) };
            cboSource.SetBounds(10, 30, 320, 24);
            lstTargets.SetBounds(10, 80, 320, 140);
            chkAutomatic.Location = new Point(10, 228);
            Controls.AddRange(new Control[] {
                new KryptonLabel { Text = "Source", Location = new Point(10, 8) }, cboSource,
                new KryptonLabel { Text = "Targets", Location = new Point(10, 58) }, lstTargets, chkAutomatic, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>The cross as chosen; null when no source is chosen.</summary>
        public Cross GetCross()
        {
            ISource source = cboSource.SelectedItem as ISource;
            if (source == null) return null;
            Cross cross = new Cross { Source = source, IsAutomatic = chkAutomatic.Checked };
            cross.Targets.AddRange(lstTargets.CheckedItems.Cast<ITarget>());
            return cross;
        }
    }
}

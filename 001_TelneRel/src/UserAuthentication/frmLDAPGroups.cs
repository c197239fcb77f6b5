/*
 * A modal picker for choosing user names from LDAP groups. The left checked list holds an All
 * Users entry followed by the groups, and the right list holds the members of whichever groups are
 * selected. The public ShowDialog overloads get the group list from AuthenticationManager's LDAP
 * object. The Config overload first keeps prompting for credentials through frmLDAPLogin until
 * groups come back or the login is cancelled. Each overload that has a group list ends in the
 * private overload, which fills the lists and shows the form. On OK the checked user names are
 * returned, and null is returned when none are checked or the dialog was cancelled.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel;
using TelneRel.Forms;

namespace UserAuthentication
{
    public class frmLDAPGroups : KryptonForm
    {
        /// <summary>
        /// Every LDAP query in this form goes through this shared instance's LDAP member.
        /// </summary>
        private AuthenticationManager manager = AuthenticationManager.Instance;
        /// <summary>
        /// This is a sentinel that the code tests by reference, not by text, so a real group with
        /// the same name is treated as an ordinary group.
        /// </summary>
        private KryptonListItem itemAllUsers = new KryptonListItem("-- All Users --");

        public frmLDAPGroups()
        {
            InitializeComponent();
        }

        /// <summary>
        /// A non-null but empty list from the first call skips the login loop and reaches the
        /// "cannot get groups" error in the private overload.
        /// </summary>
        public List<string> ShowDialog(Point parentFormLocation, Size parentFormSize, Config conf)
        {
            List<string> groups = manager.LDAP.GetUserGroupsList();

            if (groups != null) return ShowDialog(parentFormLocation, parentFormSize, groups);

            //Try logging in via dialog
            using (frmLDAPLogin frmLD = new frmLDAPLogin())
            {
                while (groups == null || groups.Count == 0)
                {
                    // The credentials typed in are written into conf before each retry, so the
                    // caller's Config keeps the last values tried, even when they failed.
                    if (frmLD.ShowDialog(parentFormLocation, parentFormSize, conf) != DialogResult.OK) return null;
                    conf.LDAPServer = frmLD.Server;
                    conf.LDAPUser = frmLD.User;
                    conf.LDAPPass = frmLD.Pass;
                    groups = manager.LDAP.GetUserGroupsList(conf.LDAPServer, conf.LDAPUser, conf.LDAPPass);

                    if (groups == null || groups.Count == 0)
                    {
                        TelneRel.Forms.MessageBox.Show(Translator.Instance.T("Cannon login into domain"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                    else break;
                }
            }

            if (groups == null) return null;

            return ShowDialog(parentFormLocation, parentFormSize, groups);
        }

        /// <summary>
        /// This overload does not prompt for credentials, so a null list ends it with null.
        /// </summary>
        public List<string> ShowDialog(Point parentFormLocation, Size parentFormSize)
        {
            List<string> groups = manager.LDAP.GetUserGroupsList();

            if (groups == null) return null;

            return ShowDialog(parentFormLocation, parentFormSize, groups);
        }

        public List<string> ShowDialog(Point parentFormLocation, Size parentFormSize, string LDAPAddress, string LDAPUser, string LDAPPass)
        {
            List<string> groups = manager.LDAP.GetUserGroupsList(LDAPAddress, LDAPUser, LDAPPass);

            if (groups == null) return null;

            return ShowDialog(parentFormLocation, parentFormSize, groups);
        }

        /// <summary>
        /// The integer is cast to PaletteMode. The temporary KryptonManager is used only to set the
        /// global palette.
        /// </summary>
        public void SetKryptonPalette(int palette)
        {
            KryptonManager kMan = new KryptonManager();
            kMan.GlobalPalette = KryptonManager.GetPaletteForMode((PaletteMode)palette);

            kMan = null;
        }

        private List<string> ShowDialog(Point parentFormLocation, Size parentFormSize, List<string> groups)
        {
            if (groups == null || groups.Count == 0)
            {
                TelneRel.Forms.MessageBox.Show(Translator.Instance.T("Cannon get user groups"), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                return null;
            }

            List<string> groupUsers = null;

            // The same centring rule as above, using the location and size that were passed in.
            int locX = parentFormLocation.X + parentFormSize.Width / 2 - Size.Width / 2;
            int locY = parentFormLocation.Y + parentFormSize.Height / 2 - Size.Height / 2;
            StartPosition = FormStartPosition.Manual;
            Location = new Point(locX, locY);

            // All Users always takes index 0, ahead of the group names.
            chklstGroups.Items.Add(itemAllUsers);
            foreach (string sgroup in groups)
                chklstGroups.Items.Add(new KryptonListItem(sgroup));

            // The handlers are attached only after the lists are filled, so adding items does not
            // trigger user lookups.
            chklstGroups.SelectedIndexChanged += new EventHandler(ChklstGroups_SelectedIndexChanged);
            chklstGroups.ItemCheck += new ItemCheckEventHandler(ChklstGroups_ItemCheck);

            if (ShowDialog() != DialogResult.OK) return null;

            chklstGroups.SelectedIndexChanged -= new EventHandler(ChklstGroups_SelectedIndexChanged);
            chklstGroups.ItemCheck -= new ItemCheckEventHandler(ChklstGroups_ItemCheck);

            groupUsers = new List<string>();
            // The result comes from the checked users, not from the checked groups. A user counts
            // only if it is listed in the right-hand list and checked.
            foreach (KryptonListItem item in chklstUsers.CheckedItems)
                groupUsers.Add(item.ShortText);

            return groupUsers.Count > 0 ? groupUsers : null;
        }

        /// <summary>
        /// ItemCheck fires before the check state changes, so the new state is read from
        /// e.NewValue.
        /// </summary>
        private void ChklstGroups_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            CheckGroupUsers(e.Index, e.NewValue == CheckState.Checked ? true : false);
        }

        private void ChklstGroups_SelectedIndexChanged(object sender, EventArgs e)
        {
            ShowSelectedGroupsUsers();
        }

        /// <summary>
        /// This rebuilds the user list for the current group selection but keeps checked users. For
        /// example, if x was checked under group A and the selection moves to B, x stays and B's
        /// members are added.
        /// </summary>
        private void ShowSelectedGroupsUsers()
        {
            ClearUsersList();

            List<string> groupsNames = new List<string>();
            bool bAll = false;
            foreach (KryptonListItem item in chklstGroups.SelectedItems)
            {
                if (item == itemAllUsers)
                {
                    bAll = true;
                    continue;
                }
                groupsNames.Add(item.ShortText);
            }

            List<string> users = null;

            // If All Users is among the selected items, the other selected groups are ignored.
            if (bAll)
                users = manager.LDAP.GetUserNamesList();
            else
                users = manager.LDAP.GetUserNamesList(groupsNames);

            // Names are compared exactly. A user who belongs to two selected groups, or who was
            // kept because it is checked, is listed only once.
            bool match = false;
            foreach (string item in users)
            {
                match = false;
                for (int i = 0; i < chklstUsers.Items.Count; i++)
                {
                    KryptonListItem currItem = chklstUsers.Items[i] as KryptonListItem;
                    if (currItem == null) continue;

                    if (string.Compare(currItem.ShortText, item) == 0)
                    {
                        match = true;
                        break;
                    }
                }
                if (!match)
                    chklstUsers.Items.Add(new KryptonListItem(item));
            }
        }

        /// <summary>
        /// Removes every unchecked user. The items are collected first and removed afterwards, so
        /// the list is not changed while the index loop runs.
        /// </summary>
        private void ClearUsersList()
        {
            List<KryptonListItem> toRemove = new List<KryptonListItem>();

            for (int i = 0; i < chklstUsers.Items.Count; i++)
            {
                KryptonListItem currItem = chklstUsers.Items[i] as KryptonListItem;
                if (currItem == null) continue;

                if (chklstUsers.CheckedItems.Contains(currItem)) continue;

                toRemove.Add(currItem);
            }

            foreach (KryptonListItem item in toRemove)
                chklstUsers.Items.Remove(item);
        }

        /// <summary>
        /// All Users sets the state of every listed user. Otherwise the group's members are fetched
        /// again and only those already listed are changed. Unchecking a group therefore unchecks
        /// its members even when another checked group also contains them.
        /// </summary>
        private void CheckGroupUsers(int groupIndex, bool check)
        {
            List<string> groupsNames = new List<string>();
            KryptonListItem item = chklstGroups.Items[groupIndex] as KryptonListItem;
            if (item == null) return;

            if (item == itemAllUsers)
            {
                for (int i = 0; i < chklstUsers.Items.Count; i++)
                    chklstUsers.SetItemChecked(i, check);
            }
            else
            {
                groupsNames.Add(item.ShortText);
                List<string> users = manager.LDAP.GetUserNamesList(groupsNames);
                foreach (string name in users)
                {
                    for (int i = 0; i < chklstUsers.Items.Count; i++)
                    {
                        KryptonListItem currItem = chklstUsers.Items[i] as KryptonListItem;
                        if (currItem == null) continue;

                        if (string.Compare(currItem.ShortText, name) == 0)
                        {
                            chklstUsers.SetItemChecked(i, check);
                            break;
                        }
                    }
                }
            }
        }

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// btnOk has DialogResult.OK preset, so OK closes the form with no handler or check.
        /// </summary>
        private void InitializeComponent()
        {
            kryptonPanel1 = new KryptonPanel();
            chklstGroups = new KryptonCheckedListBox();
            btnOk = new KryptonButton();
            btnCancel = new KryptonButton();
            kryptonSplitContainer1 = new KryptonSplitContainer();
            chklstUsers = new KryptonCheckedListBox();
            ((System.ComponentModel.ISupportInitialize)(kryptonPanel1)).BeginInit();
            kryptonPanel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(kryptonSplitContainer1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(kryptonSplitContainer1.Panel1)).BeginInit();
            kryptonSplitContainer1.Panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(kryptonSplitContainer1.Panel2)).BeginInit();
            kryptonSplitContainer1.Panel2.SuspendLayout();
            kryptonSplitContainer1.SuspendLayout();
            SuspendLayout();
            // 
            // kryptonPanel1
            // 
            kryptonPanel1.Controls.Add(kryptonSplitContainer1);
            kryptonPanel1.Controls.Add(btnOk);
            kryptonPanel1.Controls.Add(btnCancel);
            kryptonPanel1.Dock = DockStyle.Fill;
            kryptonPanel1.Location = new Point(0, 0);
            kryptonPanel1.Name = "kryptonPanel1";
            kryptonPanel1.Size = new Size(939, 529);
            kryptonPanel1.TabIndex = 0;
            // 
            // chklstGroups
            // 
            chklstGroups.Dock = DockStyle.Fill;
            chklstGroups.Location = new Point(0, 0);
            chklstGroups.Name = "chklstGroups";
            chklstGroups.Size = new Size(489, 486);
            chklstGroups.TabIndex = 7;
            // 
            // btnOk
            // 
            btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOk.DialogResult = DialogResult.OK;
            btnOk.Location = new Point(746, 492);
            btnOk.Name = "btnOk";
            btnOk.Size = new Size(90, 25);
            btnOk.TabIndex = 5;
            btnOk.Values.Text = "OK";
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new Point(842, 492);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(90, 25);
            btnCancel.TabIndex = 6;
            btnCancel.Values.Text = "Cancel";
            // 
            // kryptonSplitContainer1
            // 
            kryptonSplitContainer1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            kryptonSplitContainer1.Cursor = Cursors.Default;
            kryptonSplitContainer1.Location = new Point(0, 0);
            kryptonSplitContainer1.Name = "kryptonSplitContainer1";
            // 
            // kryptonSplitContainer1.Panel1
            // 
            kryptonSplitContainer1.Panel1.Controls.Add(chklstGroups);
            // 
            // kryptonSplitContainer1.Panel2
            // 
            kryptonSplitContainer1.Panel2.Controls.Add(chklstUsers);
            kryptonSplitContainer1.Size = new Size(939, 486);
            kryptonSplitContainer1.SplitterDistance = 489;
            kryptonSplitContainer1.TabIndex = 8;
            // 
            // chklstUsers
            // 
            chklstUsers.Dock = DockStyle.Fill;
            chklstUsers.Location = new Point(0, 0);
            chklstUsers.Name = "chklstUsers";
            chklstUsers.Size = new Size(445, 486);
            chklstUsers.TabIndex = 8;
            // 
            // frmLDAPGroups
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(939, 529);
            Controls.Add(kryptonPanel1);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmLDAPGroups";
            ShowIcon = false;
            ShowInTaskbar = false;
            Text = "Select LDAP Users";
            ((System.ComponentModel.ISupportInitialize)(kryptonPanel1)).EndInit();
            kryptonPanel1.ResumeLayout(false);
            kryptonSplitContainer1.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(kryptonSplitContainer1.Panel1)).EndInit();
            kryptonSplitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(kryptonSplitContainer1.Panel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(kryptonSplitContainer1)).EndInit();
            kryptonSplitContainer1.ResumeLayout(false);
            ResumeLayout(false);
        }

        private KryptonPanel kryptonPanel1;
        private KryptonButton btnOk;
        private KryptonButton btnCancel;
        private KryptonCheckedListBox chklstGroups;
        private KryptonSplitContainer kryptonSplitContainer1;
        private KryptonCheckedListBox chklstUsers;
        #endregion
    }
}

using System;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace UserAuthentication
{
    /// <summary>
    /// Asks for the directory server (domain) to sign in to, when this computer is joined to
    /// none.
    /// </summary>
    public class frmLDAPPrompt : KryptonForm
    {
        private KryptonTextBox txtServer;

        public frmLDAPPrompt()
        {
            InitializeComponent();
        }

        public string Server { get { return txtServer.Text; } }

        /// <summary>Shows the dialog centred over the parent form's location and size.</summary>
        public DialogResult ShowDialog(Point parentFormLocation, Size parentFormSize)
        {
            LDAPDialogs.CenterOver(this, parentFormLocation, parentFormSize);
            return ShowDialog();
        }

        private void InitializeComponent()
        {
            KryptonPanel panel = new KryptonPanel { Dock = DockStyle.Fill };
            txtServer = LDAPDialogs.AddField(panel, "Domain", 6, false);
            LDAPDialogs.AddButtons(this, panel, 40);
            ClientSize = new Size(352, 77);
            Controls.Add(panel);
            MaximizeBox = false;
            MinimizeBox = false;
            ShowIcon = false;
            ShowInTaskbar = false;
            Text = "Domain";
        }
    }

    /// <summary>Asks for a directory server and an account to read its groups and users with.</summary>
    public class frmLDAPLogin : KryptonForm
    {
        private KryptonTextBox txtServer, txtUser, txtPass;

        public frmLDAPLogin()
        {
            InitializeComponent();
        }

        public string Server { get { return txtServer.Text; } }
        public string User { get { return txtUser.Text; } }
        public string Pass { get { return txtPass.Text; } }

        /// <summary>Shows the dialog centred over the parent form, filled with the server and account the configuration holds.</summary>
        public DialogResult ShowDialog(Point parentFormLocation, Size parentFormSize, Config conf)
        {
            if (conf != null)
            {
                txtServer.Text = conf.LDAPServer;
                txtUser.Text = conf.LDAPUser;
                txtPass.Text = conf.LDAPPass;
            }
            LDAPDialogs.CenterOver(this, parentFormLocation, parentFormSize);
            return ShowDialog();
        }

        private void InitializeComponent()
        {
            KryptonPanel panel = new KryptonPanel { Dock = DockStyle.Fill };
            txtServer = LDAPDialogs.AddField(panel, "Server", 6, false);
            txtUser = LDAPDialogs.AddField(panel, "User", 35, false);
            txtPass = LDAPDialogs.AddField(panel, "Password", 64, true);
            LDAPDialogs.AddButtons(this, panel, 100);
            ClientSize = new Size(352, 137);
            Controls.Add(panel);
            MaximizeBox = false;
            MinimizeBox = false;
            ShowIcon = false;
            ShowInTaskbar = false;
            Text = "Domain login";
        }
    }

    /// <summary>What the two directory dialogs share: their rows, buttons and placement.</summary>
    internal static class LDAPDialogs
    {
        public static void CenterOver(Form form, Point parentFormLocation, Size parentFormSize)
        {
            // A parent given as -1 (no parent) leaves the dialog where Windows places it.
            if (parentFormSize.Width < 0 || parentFormSize.Height < 0) return;
            form.StartPosition = FormStartPosition.Manual;
            form.Location = new Point(parentFormLocation.X + parentFormSize.Width / 2 - form.Size.Width / 2,
                                      parentFormLocation.Y + parentFormSize.Height / 2 - form.Size.Height / 2);
        }

        public static KryptonTextBox AddField(KryptonPanel panel, string caption, int y, bool password)
        {
            KryptonLabel label = new KryptonLabel { LabelStyle = LabelStyle.BoldPanel, Location = new Point(5, y + 3) };
            label.Values.Text = caption;
            KryptonTextBox text = new KryptonTextBox { Location = new Point(116, y), Size = new Size(223, 23), UseSystemPasswordChar = password };
            panel.Controls.Add(label);
            panel.Controls.Add(text);
            return text;
        }

        public static void AddButtons(Form form, KryptonPanel panel, int y)
        {
            KryptonButton ok = new KryptonButton { DialogResult = DialogResult.OK, Location = new Point(153, y), Size = new Size(90, 25) };
            KryptonButton cancel = new KryptonButton { DialogResult = DialogResult.Cancel, Location = new Point(249, y), Size = new Size(90, 25) };
            ok.Values.Text = "OK";
            cancel.Values.Text = "Cancel";
            panel.Controls.Add(ok);
            panel.Controls.Add(cancel);
            form.AcceptButton = ok;
            form.CancelButton = cancel;
        }
    }
}

/*
 * Login dialog that reads a username and password, asks for a domain server when the shared
 * AuthenticationManager says one is needed, and then hands the credentials to it. Pressing Enter
 * in either text box and clicking the Login button both run Login. If no exception is thrown,
 * DialogResult becomes OK, which closes the modal dialog; if one is thrown, its message is shown
 * and the dialog stays open.
 */
using System;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;
using TelneRel.Forms;

namespace UserAuthentication
{
    public partial class frmLogin : KryptonForm
    {
        public frmLogin()
        {
            InitializeComponent();

             txtUser.KeyPress += Txt_KeyPress;
             txtPass.KeyPress += Txt_KeyPress;
        }

        public Image LogoImage
        {
            get { return pctLogo.Image; }
            set
            {
                // A null value is ignored, so the current logo stays.
                if (value == null)
                    return;

                pctLogo.Image = value;
            }
        }

        public new System.Windows.Forms.DialogResult ShowDialog()
        {
            return ShowDialog(null);
        }

        public new System.Windows.Forms.DialogResult ShowDialog(System.Windows.Forms.Form parentForm)
        {
            System.Windows.Forms.DialogResult returnVal;
            if (parentForm != null)
            {
                // Centres this form on the parent, e.g. parent X 100 and width 800 with this width
                // 400 gives 100 + 400 - 200 = 300.
                int x = parentForm.Location.X + (parentForm.Size.Width / 2) - (Size.Width / 2);
                int y = parentForm.Location.Y + (parentForm.Size.Height / 2) - (Size.Height / 2);
                // Manual is needed, or the Location set below is not used.
                StartPosition = System.Windows.Forms.FormStartPosition.Manual;
                Location = new System.Drawing.Point(x, y);
            }

            returnVal = base.ShowDialog();


            return returnVal;
        }

        private void btnLogin_Click(object sender, EventArgs e)
        {
            Login();
        }

        private void Txt_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            // Keys.Enter has the same code as the carriage-return character, so this catches
            // Enter.
            if ((char)e.KeyChar == (char)System.Windows.Forms.Keys.Enter)
                Login();
        }

        private void Login()
        {
            string domain = string.Empty;

            try
            {
                // Cancelling the domain prompt returns before login and leaves the dialog open.
                if (AuthenticationManager.Instance.DomainNameRequired(txtUser.Text))
                {
                    using (frmLDAPPrompt frm = new frmLDAPPrompt())
                    {
                        Config config = new Config();
                        if (frm.ShowDialog(Location, Size) == System.Windows.Forms.DialogResult.OK)
                            domain = frm.Server;
                        else
                            return;
                    }
                }

                // The domain is set before Login and stays empty when no prompt was shown.
                AuthenticationManager.Instance.SetDomainName(domain);
                AuthenticationManager.Instance.Login(txtUser.Text, txtPass.Text);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error",
                    System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Error);
                return;
            }

            DialogResult = System.Windows.Forms.DialogResult.OK;

        }
    }
}

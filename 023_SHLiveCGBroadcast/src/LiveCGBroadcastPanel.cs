/*
 * Edits the settings of a LiveCGBroadcast target through a form: SetTarget copies the target's
 * name, address, port and encoding into the controls, and GetTarget writes the controls back into
 * that same object before returning it. The encoding list holds the system's encodings and starts
 * on code page 1252 until a target supplies its own. Test checks the entered values in order and
 * then asks the target to ping the address and query it, showing the outcome in the result label.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;
using TelneRel;
using TelneRel.Logger;
using TelneRel.Functions.Validation;
using ComponentFactory.Krypton.Toolkit;
using SocialHubLibrary;

namespace SHLiveCGBroadcast
{
    public partial class LiveCGBroadcastPanel : UserControl,ITargetPanel 
    {
        #region Main Members

        /// <summary>
        /// Null until SetTarget receives a LiveCGBroadcast; every method that uses it returns early
        /// while it is null.
        /// </summary>
        private LiveCGBroadcast cg;

        #endregion

        #region Inherited Functions
        public LiveCGBroadcastPanel()
        {
            InitializeComponent();
            InitializeLanguage();
            // Runs after InitializeComponent because it fills the combo box that call creates.
            FillEncoding();
        }
        #endregion

        #region Inherited Functions
        private void InitializeLanguage()
        {
            Translator.Instance.Push(x => lblPort.Values.Text = Translator.Instance.T(x), "Port");
            Translator.Instance.Push(x => lblComPort.Values.Text = Translator.Instance.T(x), "IpAddress");
            Translator.Instance.Push(x => lblName.Values.Text = Translator.Instance.T(x), "Target Name");
            Translator.Instance.Push(x => lblEncoding.Values.Text = Translator.Instance.T(x), "Encoding");
            Translator.Instance.Push(x => lblAttention.Values.Text = Translator.Instance.T(x), "* parameters are obligatory");
            Translator.Instance.Push(x => cmdTest.Text = Translator.Instance.T(x), "Test");
        }
        public void SetTarget(ITarget target)
        {
            // Any other target type casts to null, so the controls keep their old values and a
            // later GetTarget returns null.
            cg = target as LiveCGBroadcast;
            if (cg == null) return;

            SetPanel();
        }
        public ITarget GetTarget()
        {
            // Copies the control values into cg first, so the caller gets the edited object rather
            // than a copy.
            GetPanel();
            return cg;
        }
        #endregion

        #region Main Functions

        public bool Test()
        {
            if (InvokeRequired)
            {
                try
                {
                    // Re-runs Test on the UI thread; any exception raised through Invoke is
                    // reported as a failed test.
                    return (bool)Invoke(new TestCallback(Test));
                }
                catch
                { 
                    return false; 
                }
            }

            lblResult.Text = String.Empty;
            bool ret = false;

            if (cg == null)
            {
                lblResult.Text = Translator.Instance.T("The output target is null or empty.");
                return ret;
            }
            if (String.IsNullOrEmpty(txtName.Text))
            {
                txtName.Focus();
                lblResult.Text = Translator.Instance.T("The output target name is required.");
                return ret;
            }
            if (String.IsNullOrEmpty(txtIpAddress.Text))
            {
                txtIpAddress.Focus();
                lblResult.Text = Translator.Instance.T("The IP address is required.");
                return ret;
            }
            if (!LibValidation.IsIP4Address(txtIpAddress.Text))
            {
                txtIpAddress.Focus();
                lblResult.Text = Translator.Instance.T("The IP address is not correct.");
                return ret;
            }

            // Uses the values typed in the controls, not the ones stored in cg, since GetPanel is
            // not called here.
            ret = cg.Ping(txtIpAddress.Text, (int)nudPort.Value);
            if (!ret)
                lblResult.Text = String.Format(Translator.Instance.T("{0} not reply to the ping."), txtIpAddress.Text);
            else
            {
                // Queried only after a successful ping, so ret is true only when both calls
                // succeed.
                ret = cg.GetInfo(txtIpAddress.Text, (int)nudPort.Value);
                if (!ret)
                    lblResult.Text = String.Format(Translator.Instance.T("{0} not reply any CG application."), txtIpAddress.Text);
                else
                    lblResult.Text = Translator.Instance.T("Test connection successfully.");
            }
            return ret;
        }

        private void FillEncoding()
        {
            cboEncoding.Items.Clear();
            cboEncoding.Items.AddRange(Encoding.GetEncodings());
            cboEncoding.DisplayMember = "DisplayName";

            foreach (EncodingInfo ei in cboEncoding.Items)
            {
                if (ei == null) continue;
                if (ei.CodePage != 1252) continue;
                // Selects an instance taken from Items itself, so it matches an entry in the list.
                cboEncoding.SelectedItem = ei;
                break;
            }
        }

        private void SetPanel()
        {
            if (cg == null) return;

            lblTitle.Text = cg.GetKey();
            lblTitle.Values.Image = cg.Avatar;
            txtName.Text = cg.Name;
            txtIpAddress.Text = cg.IpAddress;
            nudPort.Value = cg.Port;

            EncodingInfo[] eis = Encoding.GetEncodings();
            if (eis != null)
                foreach (EncodingInfo ei in eis)
                {
                    if (ei == null) continue;
                    // If no encoding has the target's code page, the combo box keeps its current
                    // selection.
                    if (ei.CodePage != cg.CodePageEnconding) continue;
                    cboEncoding.SelectedItem = ei;
                    break;
                }
        }
        private void GetPanel()
        {
            if (cg == null) return;

            cg.Name = txtName.Text;
            cg.IpAddress = txtIpAddress.Text;
            cg.Port = (int)nudPort.Value;
            // With nothing selected, the target keeps its previous code page.
            if (cboEncoding.SelectedItem != null)
                cg.CodePageEnconding = (cboEncoding.SelectedItem as EncodingInfo).CodePage;
        }
        #endregion

        #region Events
        private void cmdTest_Click(object sender, EventArgs e)
        {
            // Test has already shown the reason in the result label, so only the failure is logged
            // here.
            if(!Test())
            LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR,this.Name+ " test connection failed."));;
        }
        #endregion

        #region Main Delegate
        /// <summary>
        /// Has the same signature as Test so that Invoke can call it and return its bool.
        /// </summary>
        private delegate bool TestCallback();
        #endregion
    }
}

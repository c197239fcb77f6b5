/*
 * A WinForms settings panel for one TigerShark target. SetTarget copies the target's properties
 * into the controls, and GetTarget copies the edited values back before returning the same object.
 * Test validates the fields and pings the entered address, writing a translated result to
 * lblResult. The label texts are registered with Translator so they refresh through the Translate
 * callbacks.
 */
using System;
using System.Windows.Forms;
using TelneRel;
using TelneRel.Functions.Validation;
using TelneRel.Logger;
using SocialHubLibrary;

namespace SHTigerShark
{
    public partial class TigerSharkPanel : UserControl, ITargetPanel 
    {
        #region Attributes
        /// <summary>
        /// The target being edited; it is null until SetTarget receives a TigerShark, and every
        /// method treats null as nothing to do.
        /// </summary>
        private TigerShark ts;
        #endregion

        #region Constructor
        public TigerSharkPanel()
        {
            //Init component
            InitializeComponent();

            //Setup the language
            InitializeLanguage();
        }
        #endregion

        #region Setup The Language
        /// <summary>
        /// Each Push pairs an English source text with a callback; the callback receives the text
        /// and writes its translation into one control.
        /// </summary>
        private void InitializeLanguage()
        {
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(TranslateUdpPort), "UDP Port");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(TranslateIpAddress), "IpAddress");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(TranslateName), "Target Name");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(TranslateReadCommunity), "Read Community");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(TranslateWriteCommunity), "Write Community");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(TranslateAttention), "* parameters are obligatory");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(TranslateTest), "Test");
        }
        private void TranslateUdpPort(string text)
        {
            lblUdpPort.Values.Text = Translator.Instance.T(text);
        }
        private void TranslateIpAddress(string text)
        {
            lblComPort.Values.Text = Translator.Instance.T(text);
        }
        private void TranslateName(string text)
        {
            lblName.Values.Text = Translator.Instance.T(text);
        }
        private void TranslateReadCommunity(string text)
        {
            lblReadCommunity.Values.Text = Translator.Instance.T(text);
        }
        private void TranslateWriteCommunity(string text)
        {
            lblWriteCommunity.Values.Text = Translator.Instance.T(text);
        }
        private void TranslateAttention(string text)
        {
            lblAttention.Values.Text = Translator.Instance.T(text);
        }
        private void TranslateTest(string text)
        {
            cmdTest.Text = Translator.Instance.T(text);
        }
        #endregion

        #region Cross Thread
        /// <summary>
        /// Lets Test marshal itself onto the UI thread through Invoke.
        /// </summary>
        private delegate bool TestCallback();
        #endregion

        #region ITargetPanel Methods
        /// <summary>
        /// Any target that is not a TigerShark leaves ts null and the controls unchanged.
        /// </summary>
        public void SetTarget(ITarget target)
        {
            ts = target as TigerShark;
            if (ts == null) return;

            SetPanel();
        }
        /// <summary>
        /// Writes the control values into the target first, so the returned object carries the
        /// latest edits.
        /// </summary>
        public ITarget GetTarget()
        {
            GetPanel();
            return ts;
        }
        /// <summary>
        /// It can be called from any thread; off the UI thread it re-enters itself through Invoke,
        /// and an exception during marshaling yields false.
        /// </summary>
        public bool Test()
        {
            if (this.InvokeRequired)
            {
                try
                {
                    return (bool)this.Invoke(new TestCallback(Test));
                }
                catch
                {
                    return false;
                }
            }
            else
            {
                lblResult.Text = string.Empty;
                bool result = false;
                if (ts == null)
                {
                    lblResult.Text = Translator.Instance.T("The output target is null or empty.");
                    return result;
                }
                // Checks run in order (target, name, IP present, IPv4 format), and the first
                // failure focuses the field and stops. Only the name and IP address are validated
                // here.
                if (string.IsNullOrEmpty(txtName.Text))
                {
                    txtName.Focus();
                    lblResult.Text = Translator.Instance.T("The output target name is required.");
                    return result;
                }
                if (string.IsNullOrEmpty(txtIpAddress.Text))
                {
                    txtIpAddress.Focus();
                    lblResult.Text = Translator.Instance.T("The IP address is required.");
                    return result;
                }
                if (!LibValidation.IsIP4Address(txtIpAddress.Text))
                {
                    txtIpAddress.Focus();
                    lblResult.Text = Translator.Instance.T("The IP address is not correct.");
                    return result;
                }
                //Test the connection
                result = ts.Ping(txtIpAddress.Text, (int)nudPort.Value);
                if (!result) lblResult.Text = string.Format(Translator.Instance.T("{0} not reply to the ping."), txtIpAddress.Text);
                else lblResult.Text = Translator.Instance.T("Test connection successfully.");
                return result;
            }
        }
        #endregion

        #region Private Methods
        private void SetPanel()
        {
            if (ts == null) return;

            lblTitle.Text = ts.GetKey();
            lblTitle.Values.Image = ts.Avatar;
            txtName.Text = ts.Name;
            txtIpAddress.Text = ts.IPAddress;
            txtReadCommunity.Text = ts.ReadCommunity;
            txtWriteCommunity.Text = ts.WriteCommunity;
            // nudPort only accepts 0 to 100000, so a stored port outside that range would make
            // this assignment throw.
            nudPort.Value = ts.UdpPort;
        }
        private void GetPanel()
        {
            if (ts == null) return;

            ts.Name = txtName.Text;
            ts.IPAddress = txtIpAddress.Text;
            ts.UdpPort = (int)nudPort.Value;
            ts.ReadCommunity = txtReadCommunity.Text;   
            ts.WriteCommunity = txtWriteCommunity.Text;   
        }
        #endregion

        #region UI Handlers
        private void cmdTest_Click(object sender, EventArgs e)
        {
            // Test has already shown the reason in lblResult; the click handler only adds an error
            // log entry on failure.
            if (!Test()) LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
        }
        #endregion
    }
}

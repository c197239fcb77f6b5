/*
 * Connects a WhatsApp source object to an editing panel. SetSource copies the source's settings
 * into the controls, while GetSource and Test copy the control values back onto that same object.
 * The single field wa is shared by every method and stays null when the source passed in is not a
 * WhatsApp, in which case SetPanel and GetPanel return at once and Test reports the null source.
 * Test checks the required text fields, commits the panel values, clears the access token and
 * attempts a login, and shows the outcome in the result label. The combo boxes are filled from two
 * enums in the constructor, before any source is set.
 */
using System;
using System.Windows.Forms;

using Krypton = ComponentFactory.Krypton.Toolkit;

using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;


namespace SHWhatsApp
{
    public partial class SHWhatsAppPanel : UserControl , ISourcePanel
    {
        /// <summary>
        /// The source being edited. It is changed in place, so GetSource returns the same instance
        /// SetSource received, carrying the edited values.
        /// </summary>
        private WhatsApp wa;

        #region Constructor

        // Constructor //
        public SHWhatsAppPanel()
        {
            InitializeComponent();
            // Runs after InitializeComponent because the delegates write to controls that must
            // already exist.
            InitializeLanguage();

            // Filled before any SetSource call so that SetPanel has items to match the stored
            // anchor and scale against.
            FillCombos();
        }

        /// <summary>
        /// Pairs each caption setter with its English key in the shared translator; the delegate
        /// receives the key and writes the translated text to its control.
        /// </summary>
        void InitializeLanguage()
        {
            Translator.Instance.Push<string>(delegate(string x) { chkHidePhoneNumber.Values.Text = Translator.Instance.T(x); }, "Hide phone number");
            Translator.Instance.Push<string>(delegate(string x) { lblName.Values.Text = Translator.Instance.T(x); }, "Source Name");
            Translator.Instance.Push<string>(delegate(string x) { lblMaxPost.Values.Text = Translator.Instance.T(x); }, "Max posts");
            Translator.Instance.Push<string>(delegate(string x) { lblInterval.Values.Text = Translator.Instance.T(x); }, "Refresh seconds");
            Translator.Instance.Push<string>(delegate(string x) { lblLastDays.Values.Text = Translator.Instance.T(x); }, "Last days");
            Translator.Instance.Push<string>(delegate(string x) { lblPath.Values.Text = Translator.Instance.T(x); }, "Shared folder");
            Translator.Instance.Push<string>(delegate(string x) { lblIpAddress.Values.Text = Translator.Instance.T(x); }, "Hostname");
            Translator.Instance.Push<string>(delegate(string x) { lblPort.Text = Translator.Instance.T(x); }, "Port");
            Translator.Instance.Push<string>(delegate(string x) { lblAttention.Values.Text = Translator.Instance.T(x); }, "* parameters are obligatory");
            Translator.Instance.Push<string>(delegate(string x) { lblSSH.Values.Text = Translator.Instance.T(x); }, "** consider to use a rootable device for the permissions to access to the file system");
            Translator.Instance.Push<string>(delegate(string x) { cmdTest.Text = Translator.Instance.T(x); }, "Test");
            Translator.Instance.Push<string>(delegate(string x) { chkHideGroupMessages.Text = Translator.Instance.T(x); }, "Hide WhatsApp groups messages");
            Translator.Instance.Push<string>(delegate(string x) { chkMergeImages.Text = Translator.Instance.T(x); }, "Merge avatar with message image");
            Translator.Instance.Push<string>(delegate(string x) { chkHideImage.Text = Translator.Instance.T(x); }, "Hide image");
            Translator.Instance.Push<string>(delegate(string x) { chkHideSender.Text = Translator.Instance.T(x); }, "Hide sender");
            Translator.Instance.Push<string>(delegate(string x) { chkHideBody.Text = Translator.Instance.T(x); }, "Hide body");
        }

        #endregion

        #region Public Methods

        public void SetSource(ISource source)
        {
            // A source of any other type sets wa to null and leaves the controls showing whatever
            // they held before.
            wa = source as WhatsApp;
            if (wa == null) return;
            SetPanel();
        }

        public ISource GetSource()
        {
            // Writes the control values into wa before returning it; returns null if no WhatsApp
            // source was set.
            GetPanel();
            return wa;
        }

        public bool Test()
        {
            // Test reads and writes controls, so a call from another thread reruns it on the UI
            // thread through Invoke; any exception from that marshalled call yields false.
            if(this.InvokeRequired == true)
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
            
            lblResult.Text = string.Empty;

            bool bResult = false;
            
            if(wa == null)
            {
                lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                return bResult;
            }
            // Checks run in the order name, hostname, path; the first empty field gets focus and
            // ends the test, so later fields are not examined.
            if(string.IsNullOrEmpty(txtName.Text) == true)
            {
                txtName.Focus();
                lblResult.Text = Translator.Instance.T("The social source name is required.");
                return bResult;
            }
            if(string.IsNullOrEmpty(txtIpAddress.Text) == true)
            {
                txtIpAddress.Focus();
                lblResult.Text = Translator.Instance.T("The IP Address is required.");
                return bResult;
            }
            if(string.IsNullOrEmpty(txtPath.Text) == true)
            {
                txtPath.Focus();
                lblResult.Text = Translator.Instance.T("The WhatsApp path is required.");
                return bResult;
            }
            
            // The panel values are committed to wa here, so running a test keeps the edits even
            // when the login then fails.
            GetPanel();
            
            // The login is attempted with the stored access token cleared to an empty string.
            wa.AccessToken = string.Empty;
            bResult = wa.Login(false);
            if(bResult == false) lblResult.Text = Translator.Instance.T("The social source login failed.");
            else lblResult.Text = Translator.Instance.T("Test connection successfully.");

            return bResult;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Each combo lists the descriptions of an enum's values and starts on the first item, but
        /// only when the enum produced at least one item.
        /// </summary>
        void FillCombos()
        {
            Type tAnchor = typeof(Anchor);
            EnumDescription.FillEnumCombo(ref cboEnumAnchor, tAnchor, true);
            if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedIndex = 0;

            Type tImageScale = typeof(ImageScale);
            EnumDescription.FillEnumCombo(ref cboEnumScale, tImageScale, true);
            if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedIndex = 0;
        }

        void SetPanel()
        {
            if (wa == null) return;

            lblTitle.Text = wa.GetKey();
            lblTitle.Values.Image = SHWhatsApp.Properties.Resources.WhatsApp;

            // The stored avatar is shrunk to 16 by 16 to fit the small button.
            cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(wa.Avatar, 16, 16);
            txtName.Text = wa.Name;
            txtIpAddress.Text = wa.IpAddress;
            txtPath.Text = wa.Path;
            // A NumericUpDown throws ArgumentOutOfRangeException for values outside its Minimum
            // and Maximum, so a stored Interval of 2 (minimum 5) or LastDays of 45 (maximum 30)
            // would fail here.
            nudPort.Value = (decimal)wa.Port;

            nudInterval.Value = (decimal)wa.Interval;
            nudLastDays.Value = (decimal)wa.LastDays;
            nudMaxPost.Value = (decimal)wa.MaximunPost;
            chkHidePhoneNumber.Checked = wa.HidePhoneNumber;
            chkHideGroupMessages.Checked = wa.ExcludeGroupMessages;

            chkMergeImages.Checked = wa.MergeAvatar;
            chkHideImage.Checked = wa.HideImage;
            chkHideSender.Checked = wa.HideSender;
            chkHideBody.Checked = wa.HideBody;
            // Items are matched by the description text of the stored enum value, the same strings
            // FillCombos put in the list.
            if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(wa.MergeAvatarPosition);
            if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedItem = EnumDescription.GetDescription(wa.MergeAvatarScale);
        }
        
        void GetPanel()
        {
            if (wa == null) return;

            wa.Name = txtName.Text;
            wa.IpAddress = txtIpAddress.Text;
            wa.Path = txtPath.Text;
            wa.Port = (int)nudPort.Value;
            wa.Interval = (int)nudInterval.Value;
            wa.LastDays = (int)nudLastDays.Value;
            wa.MaximunPost = (int)nudMaxPost.Value;
            wa.HidePhoneNumber = chkHidePhoneNumber.Checked;
            wa.ExcludeGroupMessages = chkHideGroupMessages.Checked;

            wa.MergeAvatar = chkMergeImages.Checked;
            wa.HideImage = chkHideImage.Checked;
            wa.HideSender = chkHideSender.Checked;
            wa.HideBody = chkHideBody.Checked;
            // Converts the selected description back to its enum value; with no selection the
            // source keeps its previous position and scale.
            if (cboEnumAnchor.SelectedItem != null) wa.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), Convert.ToString(cboEnumAnchor.SelectedItem));
            if (cboEnumScale.SelectedItem != null) wa.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(cboEnumScale.SelectedItem));
        }

        #endregion

        #region Event Methods

        void cmdAvatar_Click(object sender, EventArgs e)
        {
            if (cmdAvatar == null) return;
            // The dialog is disposed when the using block ends, whatever the user chose.
            using (OpenFileDialog oDialog = new OpenFileDialog())
            {
                oDialog.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|Tga files (*.tga)|*.TGA|Flash Swf files (*.swf)|*.SWF|Bitmap files (*.bmp)|*.BMP|Jpeg files (*.jpg)|*.JPG;*.JPEG|Gif files (*.gif)|*.GIF|Png files (*.png)|*.PNG|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|Ico files (*.ico)|*.ICO|Wmf files (*.wmf)|*.WMF|Emf files (*.emf)|*.EMF|Exif files (*.exif)|*.EXIF";
                oDialog.FilterIndex = 0;
                if (oDialog.ShowDialog() == DialogResult.OK)
                {
                    if (string.IsNullOrEmpty(oDialog.FileName) == false)
                    {
                        // The source keeps the full-size avatar while the button gets a 16 by 16
                        // copy; the button image changes even when no source is set.
                        if (wa != null) wa.Avatar = PluginSingleton.GetAvatar(oDialog.FileName);
                        cmdAvatar.Values.Image = PluginSingleton.GetAvatar(oDialog.FileName, 16, 16);
                    }
                }
            }
        }

        void cmdTest_Click(object sender, EventArgs e)
        {
            // Only failures are logged, as errors tagged with the control's name; the reason is
            // shown to the user in the result label that Test sets.
            if(Test() != true) LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
        }

        #endregion

        /// <summary>
        /// Lets Test pass itself to Invoke when it has to rerun on the UI thread.
        /// </summary>
        private delegate bool TestCallback();
    }
}

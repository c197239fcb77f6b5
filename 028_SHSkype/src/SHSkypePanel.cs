/*
 * Binds a Skype source to a form for editing. SetSource casts the incoming source into the shared
 * field sk and copies its values into the controls through SetPanel. GetSource and Test copy the
 * controls back into that same object through GetPanel. Test checks the required fields one at a
 * time, clears the access token and tries a login, reporting the outcome in lblResult. The
 * constructor registers label texts with the Translator singleton and fills both enum combos
 * before anything can select items in them.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.IO;

using TelneRel;
using TelneRel.Logger;

using SocialHubLibrary;

namespace SHSkype
{
    public partial class SHSkypePanel : UserControl, ISourcePanel
    {
        #region PRIVATE DELEGATES

        /// <summary>
        /// Has the same signature as Test, so Test can pass itself to Invoke and run again on the
        /// control's thread.
        /// </summary>
        private delegate bool TestCallback();

        #endregion

        #region PRIVATE VARIABLES            

        /// <summary>
        /// The source being edited. It stays null until SetSource receives a Skype instance, and
        /// every method here that reads or writes its members checks for null first.
        /// </summary>
        private Skype sk = null;

        #endregion

        #region INTERFACE METHODS

        /// <summary>
        /// SHSkypePanel constructor.
        /// </summary>
        public SHSkypePanel()
        {
            // Design components
            InitializeComponent();
            // Language
            InitializeLanguage();
            // Fill combos
            FillCombos();

            // Set default skype path
            txtPath.Text = Path.Combine(
                Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Skype");
        }

        /// <summary>
        /// Initialize language when necessary.
        /// </summary>
        private void InitializeLanguage()
        {
            // Each Push pairs a setter with a key string; the setter passes the key through T and
            // writes the result into the control.
            Translator.Instance.Push<string>(x => lblName.Values.Text = Translator.Instance.T(x), "Source Name");
            Translator.Instance.Push<string>(x => lblMaxPost.Values.Text = Translator.Instance.T(x), "Max posts");
            Translator.Instance.Push<string>(x => lblInterval.Values.Text = Translator.Instance.T(x), "Refresh seconds");
            Translator.Instance.Push<string>(x => lblLastDays.Values.Text = Translator.Instance.T(x), "Last days");
            Translator.Instance.Push<string>(x => lblPath.Values.Text = Translator.Instance.T(x), "Folder");
            Translator.Instance.Push<string>(x => lblIpAddress.Values.Text = Translator.Instance.T(x), "Hostname");
            Translator.Instance.Push<string>(x => lblEmail.Values.Text = Translator.Instance.T(x), "Username");
            Translator.Instance.Push<string>(x => lblPassword.Values.Text = Translator.Instance.T(x), "Password");

            // These footnote markers match the ExtraText asterisks set in the designer on the
            // required labels and on the Folder label.
            Translator.Instance.Push<string>(x => lblAttention.Values.Text = Translator.Instance.T(x), "* parameters are obligatory");
            Translator.Instance.Push<string>(x => lblSSH.Values.Text = Translator.Instance.T(x), "** consider to use a rootable device for the permissions to access to the file system");

            Translator.Instance.Push<string>(x => cmdTest.Text = Translator.Instance.T(x), "Test");

            Translator.Instance.Push<string>(x => chkMergeImages.Text = Translator.Instance.T(x), "Merge avatar with message image");
            Translator.Instance.Push<string>(x => chkHideImage.Text = Translator.Instance.T(x), "Hide image");
            Translator.Instance.Push<string>(x => chkHideSender.Text = Translator.Instance.T(x), "Hide sender");
            Translator.Instance.Push<string>(x => chkHideBody.Text = Translator.Instance.T(x), "Hide body");
        }

        /// <summary>
        /// Set panel sources.
        /// </summary>
        /// <param name="source">Social source.</param>
        public void SetSource(ISource source)
        {
            // `as` yields null for any source that is not a Skype, so a wrong source type leaves
            // the panel unbound instead of throwing.
            sk = (source as Skype);
            
            // With no Skype bound, the controls keep their constructor defaults, including the
            // ApplicationData\Skype folder.
            if (sk == null) return;
 
            // Set panel
            SetPanel();
        }

        /// <summary>
        /// Get panel sources.
        /// </summary>
        /// <returns>Social source.</returns>
        public ISource GetSource()
        {
            // Get panel
            GetPanel(); 
            
            // Returns the instance given to SetSource, now updated from the controls, or null if
            // SetSource never received a Skype.
            return sk;
        }

        /// <summary>
        /// Test login.
        /// </summary>
        /// <returns>True iif login is ok.</returns>
        public bool Test()
        {
            // On a worker thread, Test calls itself again on the UI thread so that all control
            // access happens there; the blocking Invoke hands back the inner result.
            if (InvokeRequired)
            {
                try
                {
                    TestCallback method = new TestCallback(Test);
                    return (bool)Invoke(method);
                }
                catch
                {
                    // Any exception raised during the marshalled call is reported as a failed
                    // test.
                    return false;
                }
            }

            // Clear result
            lblResult.Text = string.Empty;

            // Get ok login
            bool bOk = false;

            // Check constructor
            if (sk == null)
            {
                // With no bound source there is nothing to fill or log in with.
                lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                return bOk;
            }

            // Check name
            if (string.IsNullOrEmpty(txtName.Text))
            {
                // The checks run in the order name, username, password, folder. The first empty
                // field gets focus and its message, and the later fields are not checked. Hostname
                // is never checked, so it may be left empty.
                txtName.Focus();

                lblResult.Text = Translator.Instance.T("The social source name is required.");
                return bOk;
            }

            // Check username
            if (string.IsNullOrEmpty(txtEmail.Text))
            {
                txtEmail.Focus();

                lblResult.Text = Translator.Instance.T("The username is required.");
                return bOk;
            }

            // Check password
            if (string.IsNullOrEmpty(txtPassword.Text))
            {
                txtPassword.Focus();

                lblResult.Text = Translator.Instance.T("The password is required.");
                return bOk;
            }

            // Check path
            if (string.IsNullOrEmpty(txtPath.Text))
            {
                txtPath.Focus();

                lblResult.Text = Translator.Instance.T("The Skype path is required.");
                return bOk;
            }

            // Get social skype
            GetPanel();

            // Reset access token at login
            sk.AccessToken = string.Empty;

            // Login
            bOk = sk.Login(false);

            // The success message appears only when Login(false) returns true; the token was
            // cleared just before, so this login does not start from a stored token.
            if (!bOk)
                lblResult.Text = Translator.Instance.T("The social source login failed.");
            else
                lblResult.Text = Translator.Instance.T("Test connection successfully.");

            return bOk;
        }

        #endregion

        #region PRIVATE METHODS

        /// <summary>
        /// Fill combos.
        /// </summary>
        private void FillCombos()
        {
            // The combos hold enum description strings, which SetPanel and GetPanel match against.
            // Selecting index 0 gives a default, so GetPanel finds a SelectedItem whenever the
            // list is not empty.
            EnumDescription.FillEnumCombo(ref cboEnumAnchor, typeof(Anchor), true);
            if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedIndex = 0;

            EnumDescription.FillEnumCombo(ref cboEnumScale, typeof(ImageScale), true);
            if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedIndex = 0;

        }

        /// <summary>
        /// Sets the panel.
        /// </summary>
        private void SetPanel()
        {            
            if (sk == null) return;

            // Name
            lblTitle.Text = sk.GetKey();
            lblTitle.Values.Image = Properties.Resources.skype;            

            // Set avatar
            cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(sk.Avatar, 16, 16);

            // Generic
            txtName.Text = sk.Name;
            // Replaces the constructor's default folder with the stored path, even when the stored
            // path is empty.
            txtIpAddress.Text = sk.IpAddress;
            txtPath.Text = sk.Path;
            txtEmail.Text = sk.Username;
            txtPassword.Text = sk.Password;

            // Options
            nudInterval.Value = sk.Interval;
            // Stored values must fall inside the designer ranges: interval 5 to 86400, last days 1
            // to 30, max posts 5 to 2000. For example, a LastDays of 45 lies outside its 1 to 30
            // range.
            nudLastDays.Value = sk.LastDays;
            nudMaxPost.Value = sk.MaximunPost;

            chkMergeImages.Checked = sk.MergeAvatar;
            chkHideImage.Checked = sk.HideImage;
            chkHideSender.Checked = sk.HideSender;
            chkHideBody.Checked = sk.HideBody;

            // Selection is matched by the enum's description text, because that is what
            // FillEnumCombo put into the list.
            if (cboEnumAnchor.Items.Count > 0)
                cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(sk.MergeAvatarPosition);
           
            if (cboEnumScale.Items.Count > 0)
                cboEnumScale.SelectedItem = EnumDescription.GetDescription(sk.MergeAvatarScale);
        }

        /// <summary>
        /// Gets the panel.
        /// </summary>
        private void GetPanel()
        { 
            // Mirrors SetPanel field by field. Any field added there needs a matching write here,
            // or GetSource and Test will drop edits to it.
            if (sk == null) return;

            // Generic
            sk.Name = txtName.Text;
            sk.IpAddress = txtIpAddress.Text;
            sk.Path=txtPath.Text;
            sk.Username = txtEmail.Text;
            sk.Password = txtPassword.Text;

            // Options
            sk.Interval = (int)nudInterval.Value;
            // The casts drop any fractional part of the decimal control values.
            sk.LastDays = (int)nudLastDays.Value;
            sk.MaximunPost = (int)nudMaxPost.Value;
            sk.MergeAvatar = chkMergeImages.Checked;
            sk.HideImage = chkHideImage.Checked;
            sk.HideSender = chkHideSender.Checked;
            sk.HideBody = chkHideBody.Checked;

            // The selected description is mapped back to its enum value. With nothing selected,
            // the source keeps its previous position and scale.
            if (cboEnumAnchor.SelectedItem != null)
                sk.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), Convert.ToString(cboEnumAnchor.SelectedItem));

            if (cboEnumScale.SelectedItem != null)
                sk.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(cboEnumScale.SelectedItem));
          
        }

        #endregion

        #region EVENTS

        /// <summary>
        /// Lets the user pick an image file. The source's Avatar gets the image from
        /// GetAvatar(FileName), and the button shows a 16x16 version of it.
        /// </summary>
        private void cmdAvatar_Click(object sender, EventArgs e)
        {
            if (cmdAvatar == null) return;

            using (OpenFileDialog of = new OpenFileDialog())
            {
                of.Filter = "All image files (*.*)|" +
                    "*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF" +
                    "|Tga files (*.tga)|" + "*.TGA" +
                    "|Flash Swf files (*.swf)|" + "*.SWF" +
                    "|Bitmap files (*.bmp)|" + "*.BMP" +
                    "|Jpeg files (*.jpg)|" + "*.JPG;*.JPEG" +
                    "|Gif files (*.gif)|" + "*.GIF" +
                    "|Png files (*.png)|" + "*.PNG" +
                    "|Tiff files (*.tiff;*.tif)|" + "*.TIFF;*.TIF" +
                    "|Ico files (*.ico)|" + "*.ICO" +
                    "|Wmf files (*.wmf)|" + "*.WMF" +
                    "|Emf files (*.emf)|" + "*.EMF" +
                    "|Exif files (*.exif)|" + "*.EXIF";

                of.FilterIndex = 0;
                if (of.ShowDialog() == DialogResult.OK)                
                {
                    // When no Skype is bound, only the button image changes, so the chosen avatar
                    // is not stored anywhere.
                    if (!(string.IsNullOrEmpty(of.FileName)))
                    {
                        // Convert to base64 string
                        if (sk != null) sk.Avatar = PluginSingleton.GetAvatar(of.FileName);

                        // Set avatar                    
                        cmdAvatar.Values.Image = PluginSingleton.GetAvatar(of.FileName, 16, 16);
                    }
                }
            }
        }

        /// <summary>
        /// Logs a failed test as an error under the control's Name. The specific reason shown in
        /// lblResult is not part of the log entry.
        /// </summary>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            if (!Test())
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, Name + " test connection failed."));
        }

        #endregion        
    }
}

/*
 * Lets the user edit one X source object in a WinForms panel. SetSource binds the object and
 * SetPanel copies its properties into the controls; GetSource and Test run GetPanel, which writes
 * the controls back into that same object. Test checks the required fields in a fixed order, then
 * clears the access token and tries a login, re-invoking itself on the UI thread when called from
 * another thread. The constructor creates the controls, registers a translation callback for each
 * label, check box and the test button, and fills the three enum combos. Every method that touches
 * xSource returns early when nothing is bound.
 */
using System;
using System.Windows.Forms;
using TwitterWrapper;
using TelneRel;
using TelneRel.Functions;
using TelneRel.Logger;
using TelneRel.Forms;
using OpenFileDialog = System.Windows.Forms.OpenFileDialog;
using SocialHubLibrary;

namespace SHTwitter
{
    public partial class XPanel : UserControl, ISourcePanel
    {
        #region Private Vars

        /// <summary>
        /// The bound source. It is null until SetSource receives an X instance, and it is the only
        /// state the panel shares between its methods.
        /// </summary>
        private X xSource = null;

        /// <summary>
        /// Lets Test pass itself to Control.Invoke and get its bool result back on the UI thread.
        /// </summary>
        private delegate bool TestCallback();

        #endregion Private Vars

        #region Contructors
        /// <summary>
        /// InitializeComponent must run first, because the translation callbacks and FillCombos
        /// write to controls that it creates.
        /// </summary>
        public XPanel()
        {
            InitializeComponent();

            // Initialize language
            InitializeLanguage();

            // Fill combos
            FillCombos();
        }

        #endregion Constructors

        #region Public Functions
        /// <summary>
        /// Please, initialize language here
        /// </summary>
        private void InitializeLanguage()
        {
            // Each Push pairs a callback with an English key. The callback takes that text, looks
            // it up with Translator.Instance.T and sets one control's caption to the result.
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateDisplayName), "Sender name");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateMention), "Mention");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateHashTag), "HashTag");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateName), "Source Name");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateMaxPost), "Max posts");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateInterval), "Refresh seconds");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateLastDays), "Last days");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslatePassword), "Password");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateEmail), "Email");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateDeleteHashTagOnMessage), "Delete HashTag on message");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateDeleteTagOnMessage), "Delete HashTag and Tag on message");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateAttention), "* parameters are obligatory");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateTest), "Test");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateMergeImages), "Merge avatar with message image");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateHideImage), "Hide image");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateHideSender), "Hide sender");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateHideBody), "Hide body");
            
        }

        /// <summary>
        /// Because of the `as X` cast, passing any other ISource type, or null, sets xSource to
        /// null. That unbinds any earlier source, and the controls keep their current values.
        /// </summary>
        public void SetSource(ISource source)
        {
            xSource = source as X;
            if (xSource == null) return;
            
            SetPanel();
        }

        /// <summary>
        /// Copies the controls into xSource before returning it, so callers get the edited values.
        /// Returns null when no X source is bound.
        /// </summary>
        public ISource GetSource()
        {
            GetPanel();
            return xSource;
        }

        /// <summary>
        /// Returns true only when every check passes and the login succeeds. Off the UI thread it
        /// runs itself through Invoke, and any exception from that call is turned into false.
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
                // Clears the result from the previous run, so a stale success or error message is
                // not left showing.
                lblResult.Text = string.Empty;
                bool ok = false;

                if (xSource == null)
                {
                    lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                    return ok;
                }

                // The checks run in screen order. The first one that fails moves focus to its
                // field, shows a translated message and stops, so later fields are not checked.
                if (string.IsNullOrEmpty(txtName.Text))
                {
                    txtName.Focus();
                    lblResult.Text = Translator.Instance.T("The social source name is required.");
                    return ok;
                }

                if (string.IsNullOrEmpty(txtEmail.Text))
                {
                    txtEmail.Focus();
                    lblResult.Text = Translator.Instance.T("The email is required.");
                    return ok;
                }
                // Checks the format only after the presence check above, so an empty address gets
                // the "required" message, not the "not correct" one.
                if (!TelneRel.Functions.Validation.LibValidation.IsEmail(txtEmail.Text))
                {
                    txtEmail.Focus();
                    lblResult.Text = Translator.Instance.T("The email is not correct.");
                    return ok;
                }

                if (string.IsNullOrEmpty(txtPassword.Text))
                {
                    txtPassword.Focus();
                    lblResult.Text = Translator.Instance.T("The password is required.");
                    return ok;
                }

                // Fails only when both boxes are empty. The designer's starting texts "#" and "@"
                // count as non-empty.
                if (string.IsNullOrEmpty(txtHashTag.Text) & string.IsNullOrEmpty(txtMention.Text))
                {
                    txtHashTag.Focus();
                    lblResult.Text = Translator.Instance.T("The hashtag or mention is required.");
                    return ok;
                }

                // Writes the on-screen values into the bound source before the login, so Login
                // uses what the user typed. The source stays changed even if the login then fails.
                this.GetPanel();
                // Clears the stored token before Login(false), so the attempt starts from the
                // entered email and password, not from an earlier session.
                xSource.AccessToken = string.Empty;
                ok = xSource.Login(false);
                if (!ok) lblResult.Text = Translator.Instance.T("The social source login failed.");
                else lblResult.Text = Translator.Instance.T("Test connection successfully.");

                return ok;
            }
        }

        #endregion Public Functions

        #region Private Functions
        /// <summary>
        /// Fills each combo with the descriptions of an enum's members and selects the first item
        /// when there is one. GetPanel writes back only the combos that have a selection.
        /// </summary>
        private void FillCombos()
        {
            // Fill combo position
            EnumDescription.FillEnumCombo(ref cboEnumAnchor, typeof(Anchor), true);
            if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedIndex = 0;

            // Fill combo scale
            EnumDescription.FillEnumCombo(ref cboEnumScale, typeof(ImageScale), true);
            if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedIndex = 0;

            // Fill combo sender name
            EnumDescription.FillEnumCombo(ref cboSenderName, typeof(EnumTwitterUser), true);
            if (cboSenderName.Items.Count > 0) cboSenderName.SelectedIndex = 0;
        }

        /// <summary>
        /// Copies every editable property of xSource into the controls, the reverse of GetPanel.
        /// The avatar goes only into the button image.
        /// </summary>
        private void SetPanel()
        {
            if (xSource == null) return;

            lblTitle.Text = xSource.GetKey();
            lblTitle.Values.Image = Properties.Resources.X;
            // Shrinks the avatar to 16×16 so it fits the 25×25 button.
            cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(xSource.Avatar, 16, 16);
            txtName.Text = xSource.Name;
            txtEmail.Text = xSource.Email;
            txtPassword.Text = xSource.Password;
            // The designer limits these spinners: Interval to 5–86400, LastDays to 1–30 and
            // MaxPost to 5–2000. Stored values must fall inside these ranges.
            nudInterval.Value = xSource.Interval;
            nudLastDays.Value = xSource.LastDays;
            nudMaxPost.Value = xSource.MaximunPost;
            txtHashTag.Text = xSource.HashTag;
            txtMention.Text = xSource.Mention;
            chkDeleteHashTagOnMessage.Checked = xSource.DeleteHashTag;
            chkDeleteTagOnMessage.Checked = xSource.DeleteTag;
            chkMergeImages.Checked = xSource.MergeAvatar;
            chkHideImage.Checked = xSource.HideImage;
            chkHideSender.Checked = xSource.HideSender;
            chkHideBody.Checked = xSource.HideBody;
            // The combos hold description strings, so the enum value is turned into its
            // description to pick the matching item.
            if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedItem = TelneRel.EnumDescription.GetDescription(xSource.MergeAvatarPosition);
            if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedItem = TelneRel.EnumDescription.GetDescription(xSource.MergeAvatarScale);
            if (cboSenderName.Items.Count > 0) cboSenderName.SelectedItem = TelneRel.EnumDescription.GetDescription(xSource.SenderName);
        }

        /// <summary>
        /// Mirror of SetPanel, except for the avatar. The avatar is written straight into the
        /// source by cmdAvatar_Click, and it is not read back here.
        /// </summary>
        private void GetPanel()
        {
            if (xSource == null) return;

            // Set vars
            xSource.Name = txtName.Text;
            xSource.Email = txtEmail.Text;
            xSource.Password = txtPassword.Text;
            // The spinners return decimals, so they are cast to the int properties.
            xSource.Interval = (int)nudInterval.Value;
            xSource.LastDays = (int)nudLastDays.Value;
            xSource.MaximunPost = (int)nudMaxPost.Value;
            xSource.HashTag = txtHashTag.Text;
            xSource.Mention = txtMention.Text;
            xSource.DeleteHashTag = chkDeleteHashTagOnMessage.Checked;
            xSource.DeleteTag = chkDeleteTagOnMessage.Checked;
            xSource.MergeAvatar = chkMergeImages.Checked;
            xSource.HideImage = chkHideImage.Checked;
            xSource.HideSender = chkHideSender.Checked;
            xSource.HideBody = chkHideBody.Checked;
            // Maps the selected description string back to its enum value. When a combo has no
            // selection, the source keeps its previous value.
            if (cboEnumAnchor.SelectedItem != null) xSource.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), System.Convert.ToString(cboEnumAnchor.SelectedItem));
            if (cboEnumScale.SelectedItem != null) xSource.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), System.Convert.ToString(cboEnumScale.SelectedItem));
            if (cboSenderName.SelectedItem != null) xSource.SenderName = (EnumTwitterUser)EnumDescription.GetValue(typeof(EnumTwitterUser), System.Convert.ToString(cboSenderName.SelectedItem));
        }

        /// <summary>
        /// After the user picks a file, stores the full avatar on the bound source and shows a
        /// 16×16 version on the button. With no source bound, only the button image changes.
        /// </summary>
        private void cmdAvatar_Click(object sender, EventArgs e)
        {
            if (cmdAvatar == null) return;

            using (OpenFileDialog openFileDialog = new OpenFileDialog())
            {
                openFileDialog.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|Tga files (*.tga)|*.TGA|Flash Swf files (*.swf)|*.SWF|Bitmap files (*.bmp)|*.BMP|Jpeg files (*.jpg)|*.JPG;*.JPEG|Gif files (*.gif)|*.GIF|Png files (*.png)|*.PNG|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|Ico files (*.ico)|*.ICO|Wmf files (*.wmf)|*.WMF|Emf files (*.emf)|*.EMF|Exif files (*.exif)|*.EXIF";
                openFileDialog.FilterIndex = 0;

                if (openFileDialog.ShowDialog() == DialogResult.OK)
                {
                    // Guards the load against an empty file name, even when the dialog returns OK.
                    if (!string.IsNullOrEmpty(openFileDialog.FileName))
                    {
                        // The file is loaded twice: once at full size for the source and once at
                        // 16×16 for the button.
                        if (xSource != null) xSource.Avatar = PluginSingleton.GetAvatar(openFileDialog.FileName);
                        cmdAvatar.Values.Image = PluginSingleton.GetAvatar(openFileDialog.FileName, 16, 16);
                    }
                }
            }
        }

        /// <summary>
        /// A failed test is logged as an EXCEPTION entry that includes the control's Name. The
        /// designer sets that name to "TwitterPanel".
        /// </summary>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            if (!Test()) LoggerFactory.Instance.AddLog(new STRUCT_Log(System.DateTime.Now, ENUM_LogType.EXCEPTION, this.Name + " test connection failed."));
        }

        /// <summary>
        /// Like the other Translate methods below, this one is a Push callback that sets one
        /// control's caption to the translation of the key it receives.
        /// </summary>
        private void TranslateDisplayName(string text)
        {
            lblDisplayName.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateMention(string text)
        {
            lblMention.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateHashTag(string text)
        {
            lblHashTag.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateName(string text)
        {
            lblName.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateMaxPost(string text)
        {
            lblMaxPost.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateInterval(string text)
        {
            lblInterval.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateLastDays(string text)
        {
            lblLastDays.Values.Text = Translator.Instance.T(text);
        }

        private void TranslatePassword(string text)
        {
            lblPassword.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateEmail(string text)
        {
            lblEmail.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateDeleteHashTagOnMessage(string text)
        {
            // Check boxes and the button get their caption through Text, while labels use
            // Values.Text.
            chkDeleteHashTagOnMessage.Text = Translator.Instance.T(text);
        }

        private void TranslateDeleteTagOnMessage(string text)
        {
            chkDeleteTagOnMessage.Text = Translator.Instance.T(text);
        }

        private void TranslateAttention(string text)
        {
            lblAttention.Values.Text = Translator.Instance.T(text);
        }

        private void TranslateTest(string text)
        {
            // The key pushed for this button is "Test", but the designer sets the caption "TEST".
            // When this callback runs, the button shows the translation of "Test".
            cmdTest.Text = Translator.Instance.T(text);
        }

        private void TranslateMergeImages(string text)
        {
            chkMergeImages.Text = Translator.Instance.T(text);
        }

        private void TranslateHideImage(string text)
        {
            chkHideImage.Text = Translator.Instance.T(text);
        }

        private void TranslateHideSender(string text)
        {
            chkHideSender.Text = Translator.Instance.T(text);
        }

        private void TranslateHideBody(string text)
        {
            chkHideBody.Text = Translator.Instance.T(text);
        }

        #endregion Private Functions

        private void txtHashTag_Leave(object sender, EventArgs e)
        {
        }

        private void txtMention_Leave(object sender, EventArgs e)
        {
        }
    }
}

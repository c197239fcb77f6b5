/*
 * Edits the settings of one HuaweiSms source. SetSource binds the panel to a source and copies its
 * fields into the controls, GetSource writes the controls back into that same object and returns
 * it, and Test checks the required fields, writes them back and attempts a login, showing the
 * outcome in the result label. The constructor registers translation callbacks and fills the two
 * enum combo boxes before any source is bound, so SetPanel can select from lists that are already
 * populated. The bound source is the only shared state. Edits reach it only when GetPanel runs,
 * through GetSource or Test, except for the avatar, which the avatar button writes at once.
 */
using System;
using System.Windows.Forms;

using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;

namespace SHHuaweiSms
{
    public partial class HuaweiSmsPanel : UserControl, ISourcePanel
    {
        /// <summary>
        /// Stays null until SetSource receives a HuaweiSms; while it is null, SetPanel and GetPanel
        /// copy nothing and Test fails at its first check.
        /// </summary>
        private HuaweiSms huaweiSms;

        public HuaweiSmsPanel()
        {
            // Must run first, because the translation callbacks and FillCombos both touch controls
            // that it creates.
            this.InitializeComponent();
            this.InitializeLanguage();
            this.FillCombos();
        }

        #region Private Methods

        /// <summary>
        /// Each Push pairs a setter with an English key; the setter runs the key it is given
        /// through Translator.Instance.T and stores the result as one control's text, replacing the
        /// text set in the designer.
        /// </summary>
        private void InitializeLanguage()
        {
            Translator.Instance.Push<string>(l =>
            {
                lblIpAddress.Values.Text = Translator.Instance.T(l);
            }, "IP Address");

            Translator.Instance.Push<string>(l =>
            {
                lblName.Values.Text = Translator.Instance.T(l);
            }, "Source Name");

            Translator.Instance.Push<string>(l =>
            {
                lblMaxPost.Values.Text = Translator.Instance.T(l);
            }, "Max posts");

            Translator.Instance.Push<string>(l =>
            {
                lblInterval.Values.Text = Translator.Instance.T(l);
            }, "Refresh seconds");

            Translator.Instance.Push<string>(l =>
            {
                chkHidePhoneNumber.Values.Text = Translator.Instance.T(l);
            }, "Hide phone number");

            Translator.Instance.Push<string>(l =>
            {
                chkSmsDelete.Values.Text = Translator.Instance.T(l);
            }, "Delete SMS from SIM");

            Translator.Instance.Push<string>(l =>
            {
                lblPassword.Values.Text = Translator.Instance.T(l);
            }, "Password");

            Translator.Instance.Push<string>(l =>
            {
                lblUsername.Values.Text = Translator.Instance.T(l);
            }, "Username");

            Translator.Instance.Push<string>(l =>
            {
                lblAttention.Values.Text = Translator.Instance.T(l);
            }, "* parameters are obligatory");

            Translator.Instance.Push<string>(l =>
            {
                cmdTest.Text = Translator.Instance.T(l);
            }, "Test");

            Translator.Instance.Push<string>(l =>
            {
                chkMergeImages.Text = Translator.Instance.T(l);
            }, "Merge avatar with message image");

            Translator.Instance.Push<string>(l =>
            {
                chkHideImage.Text = Translator.Instance.T(l);
            }, "Hide image");

            Translator.Instance.Push<string>(l =>
            {
                chkHideSender.Text = Translator.Instance.T(l);
            }, "Hide sender");

            Translator.Instance.Push<string>(l =>
            {
                chkHideBody.Text = Translator.Instance.T(l);
            }, "Hide body");
        }

        /// <summary>
        /// Fills each combo with descriptions of the enum's values, which are strings rather than
        /// enum values. SetPanel selects by GetDescription and GetPanel maps the string back with
        /// GetValue. Selecting the first item gives GetPanel a non-null selection even if SetPanel
        /// never runs.
        /// </summary>
        private void FillCombos()
        {
            EnumDescription.FillEnumCombo(ref this.cboEnumAnchor, typeof(Anchor), true);
            if (this.cboEnumAnchor.Items.Count > 0)
                this.cboEnumAnchor.SelectedIndex = 0;

            EnumDescription.FillEnumCombo(ref this.cboEnumScale, typeof(ImageScale), true);
            if (this.cboEnumScale.Items.Count > 0)
                this.cboEnumScale.SelectedIndex = 0;
        }

        /// <summary>
        /// Copies the bound source into the controls; it is only called from SetSource, after the
        /// type check there.
        /// </summary>
        private void SetPanel()
        {
            if (this.huaweiSms == null)
                return;

            this.lblTitle.Text = huaweiSms.GetKey();
            this.lblTitle.Values.Image = Properties.Resources.huawei;
            this.cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(huaweiSms.Avatar, 16, 16);

            this.txtName.Text = this.huaweiSms.Name;
            this.txtUsername.Text = this.huaweiSms.Username;
            this.txtPassword.Text = this.huaweiSms.Password;
            // The stored Interval must lie in the designer range of 5 to 86400 for the numeric
            // control to accept it; Limit on the next numeric control must lie in 5 to 50.
            this.nudInterval.Value = this.huaweiSms.Interval;
            this.chkSmsDelete.Checked = this.huaweiSms.DeleteSms;
            this.chkHidePhoneNumber.Checked = this.huaweiSms.HidePhoneNumber;
            this.txtIpAddress.Text = this.huaweiSms.IpAddress;
            this.nudMaxPost.Value = this.huaweiSms.Limit;
            this.chkMergeImages.Checked = this.huaweiSms.MergeAvatar;
            this.chkHideImage.Checked = this.huaweiSms.HideImage;
            this.chkHideSender.Checked = this.huaweiSms.HideSender;
            this.chkHideBody.Checked = this.huaweiSms.HideBody;
            // Selects by description text, so the enum value is turned into the same string form
            // that FillCombos put into the list.
            if (this.cboEnumAnchor.Items.Count > 0)
                this.cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(this.huaweiSms.MergeAvatarPosition);
            if (this.cboEnumScale.Items.Count > 0)
                this.cboEnumScale.SelectedItem = EnumDescription.GetDescription(this.huaweiSms.MergeAvatarScale);
        }

        /// <summary>
        /// Writes every control back into the bound source. Numeric values are cast from decimal to
        /// int, for example 60 stays 60. A combo with nothing selected is skipped, so the source
        /// keeps its previous anchor or scale.
        /// </summary>
        private void GetPanel()
        {
            if (this.huaweiSms == null)
                return;

            this.huaweiSms.Name = this.txtName.Text;
            this.huaweiSms.Username = this.txtUsername.Text;
            this.huaweiSms.Password = this.txtPassword.Text;
            this.huaweiSms.Interval = (int)this.nudInterval.Value;
            this.huaweiSms.DeleteSms = this.chkSmsDelete.Checked;
            this.huaweiSms.HidePhoneNumber = this.chkHidePhoneNumber.Checked;
            this.huaweiSms.IpAddress = this.txtIpAddress.Text;
            this.huaweiSms.Limit = (int)this.nudMaxPost.Value;
            this.huaweiSms.MergeAvatar = chkMergeImages.Checked;
            this.huaweiSms.HideImage = chkHideImage.Checked;
            this.huaweiSms.HideSender = chkHideSender.Checked;
            this.huaweiSms.HideBody = chkHideBody.Checked;
            if (this.cboEnumAnchor.SelectedItem != null)
                this.huaweiSms.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor),
                    Convert.ToString(this.cboEnumAnchor.SelectedItem));
            if (this.cboEnumScale.SelectedItem != null)
                this.huaweiSms.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale),
                    Convert.ToString(this.cboEnumScale.SelectedItem));
        }

        #endregion

        #region ISourcePanel interface

        /// <summary>
        /// A source of any other type leaves the field null, so a later GetSource returns null and
        /// Test reports a null source.
        /// </summary>
        public void SetSource(ISource source)
        {
            this.huaweiSms = source as HuaweiSms;
            if (this.huaweiSms == null)
                return;

            this.SetPanel();
        }

        /// <summary>
        /// Commits the controls first, so the caller receives the edited values; this is the same
        /// object that was passed to SetSource, not a copy.
        /// </summary>
        public ISource GetSource()
        {
            this.GetPanel();
            return this.huaweiSms;
        }

        /// <summary>
        /// Lets Test marshal itself onto the control's thread through Invoke.
        /// </summary>
        private delegate bool TestCallback();

        /// <summary>
        /// When called off the UI thread, Test reruns itself through Invoke and returns that
        /// result; any exception from the marshalled call is reported as false. On the UI thread it
        /// checks name, username, password and IP address in that order, focuses the first empty
        /// field and stops there. IsNullOrEmpty lets whitespace-only text through.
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
                // Clears the message from the previous run, so a stale success or failure text is
                // not left on screen.
                this.lblResult.Text = string.Empty;

                bool valid = false;

                if (huaweiSms == null)
                {
                    this.lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                    return valid;
                }

                if (string.IsNullOrEmpty(this.txtName.Text))
                {
                    this.txtName.Focus();
                    this.lblResult.Text = Translator.Instance.T("The social source name is required.");
                    return valid;
                }

                if (string.IsNullOrEmpty(this.txtUsername.Text))
                {
                    this.txtUsername.Focus();
                    this.lblResult.Text = Translator.Instance.T("The username is required.");
                    return valid;
                }

                if (string.IsNullOrEmpty(this.txtPassword.Text))
                {
                    this.txtPassword.Focus();
                    this.lblResult.Text = Translator.Instance.T("The password is required.");
                    return valid;
                }

                if (string.IsNullOrEmpty(this.txtIpAddress.Text))
                {
                    this.txtIpAddress.Focus();
                    this.lblResult.Text = Translator.Instance.T("The ip address is required.");
                    return valid;
                }

                // Commits the fields before the login, so the login uses the values just typed;
                // the source keeps those values even if the login fails.
                this.GetPanel();

                valid = huaweiSms.Login(false);
                if (!valid)
                    this.lblResult.Text = Translator.Instance.T("The social source login failed.");
                else
                    this.lblResult.Text = Translator.Instance.T("Test connection successfully.");

                return valid;
            }
        }

        #endregion

        /// <summary>
        /// Stores the full-size avatar in the source at once, without waiting for GetPanel, and
        /// shows a 16x16 copy on the button. With no source bound, only the button image changes.
        /// </summary>
        private void cmdAvatar_Click(object sender, EventArgs e)
        {
            if (this.cmdAvatar == null)
                return;

            using (OpenFileDialog dlg = new OpenFileDialog())
            {
                dlg.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|Tga files (*.tga)|*.TGA|Flash Swf files (*.swf)|*.SWF|Bitmap files (*.bmp)|*.BMP|Jpeg files (*.jpg)|*.JPG;*.JPEG|Gif files (*.gif)|*.GIF|Png files (*.png)|*.PNG|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|Ico files (*.ico)|*.ICO|Wmf files (*.wmf)|*.WMF|Emf files (*.emf)|*.EMF|Exif files (*.exif)|*.EXIF";
                dlg.FilterIndex = 0;

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    if (!string.IsNullOrEmpty(dlg.FileName))
                    {
                        if (this.huaweiSms != null)
                            this.huaweiSms.Avatar = PluginSingleton.GetAvatar(dlg.FileName);
                        this.cmdAvatar.Values.Image = PluginSingleton.GetAvatar(dlg.FileName, 16, 16);
                    }
                }
            }
        }

        /// <summary>
        /// Test has already written the reason to the result label; this only adds an error log
        /// entry that uses the control's Name.
        /// </summary>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            if (!this.Test())
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR,
                    this.Name + " test connection failed."));
        }
    }
}

/*
 * Edits the settings of a Flickr source. SetSource keeps the given ISource only if it is a Flickr
 * and copies its fields into the controls; GetSource copies the controls back into that same
 * object and returns it. Test checks the required inputs in a fixed order and stops at the first
 * one that fails, putting a translated message in lblResult and focus on that box. When every
 * check passes, it writes the controls into the source and attempts a login. The combos are filled
 * in the constructor, before any SetSource, so that SetPanel can select their items by enum
 * description.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TelneRel;
using TelneRel.Logger;
using TelneRel.Functions.Validation;
using SocialHubLibrary;

namespace SHFlickr
{
    public partial class FlickrPanel : UserControl, ISourcePanel
    {
        /// <summary>
        /// The source being edited. It stays null until SetSource receives a Flickr, and while it
        /// is null SetPanel, GetPanel and Test do nothing with it.
        /// </summary>
        private Flickr f = null;

        public FlickrPanel()
        {
            InitializeComponent();
            InitializeLanguage();
            // Must run before SetSource, because SetPanel selects combo items that only exist once
            // this has filled them.
            FillCombos();
        }

        private void InitializeLanguage()
        {
            // Each call hands the Translator a setter and a key text; the setter writes the
            // translated text of that key onto the control.
            Translator.Instance.Push(x => lblTags.Values.Text                   = Translator.Instance.T(x), "Tags");
            Translator.Instance.Push(x => lblName.Values.Text                   = Translator.Instance.T(x), "Source Name");
            Translator.Instance.Push(x => lblMaxPost.Values.Text                = Translator.Instance.T(x), "Max posts");
            Translator.Instance.Push(x => lblInterval.Values.Text               = Translator.Instance.T(x), "Refresh seconds");
            Translator.Instance.Push(x => lblLastDays.Values.Text               = Translator.Instance.T(x), "Last days");
            Translator.Instance.Push(x => lblPassword.Values.Text               = Translator.Instance.T(x), "Password");
            Translator.Instance.Push(x => lblEmail.Values.Text                  = Translator.Instance.T(x), "Email");
            Translator.Instance.Push(x => lblAttention.Values.Text              = Translator.Instance.T(x), "* parameters are obligatory");
            Translator.Instance.Push(x => cmdTest.Text                          = Translator.Instance.T(x), "Test");
            Translator.Instance.Push(x => chkMergeImages.Text                   = Translator.Instance.T(x), "Merge avatar with message image");
            Translator.Instance.Push(x => chkHideImage.Text                     = Translator.Instance.T(x), "Hide image");
            Translator.Instance.Push(x => chkHideSender.Text                    = Translator.Instance.T(x), "Hide sender");
            Translator.Instance.Push(x => chkHideBody.Text                      = Translator.Instance.T(x), "Hide body");
        }

        #region ISourcePanel Members

        public void SetSource(ISource source)
        {
            // A source of any other type leaves f null, so the panel is not filled and GetSource
            // later returns null.
            this.f = source as Flickr;
            if (f == null) return;
            this.SetPanel();
        }

        public ISource GetSource()
        {
            // The controls are written into f before it is returned, so the caller gets the edited
            // object itself and not a copy.
            this.GetPanel();
            return this.f;
        }

        private delegate bool TestCallback();

        public bool Test()
        {
            // When called from a non-UI thread, Test reruns itself on the UI thread through
            // Invoke, and any exception raised there is turned into false.
            if (this.InvokeRequired)
            {
                try
                {
                    return (bool)this.Invoke(new FlickrPanel.TestCallback(this.Test));
                }
                catch
                {
                    return false;
                }
            }
            this.lblResult.Text = string.Empty;
            bool result = false;
            if (f == null)
            {
                this.lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                return result;
            }
            if (string.IsNullOrEmpty(this.txtName.Text))
            {
                this.txtName.Focus();
                this.lblResult.Text = Translator.Instance.T("The social source name is required.");
                return result;
            }
            if (string.IsNullOrEmpty(this.txtEmail.Text))
            {
                this.txtEmail.Focus();
                this.lblResult.Text = Translator.Instance.T("The email is required.");
                return result;
            }
            if (!LibValidation.IsEmail(this.txtEmail.Text))
            {
                this.txtEmail.Focus();
                this.lblResult.Text = Translator.Instance.T("The email is not correct.");
                return result;
            }
            if (string.IsNullOrEmpty(this.txtPassword.Text))
            {
                this.txtPassword.Focus();
                this.lblResult.Text = Translator.Instance.T("The password is required.");
                return result;
            }
            // A box holding only "#" counts as empty, because the designer default and
            // txtTags_Leave both leave that prefix in place.
            if (string.IsNullOrEmpty(this.txtTags.Text) || string.Compare(this.txtTags.Text, "#") == 0)
            {
                this.txtTags.Focus();
                this.lblResult.Text = Translator.Instance.T("The hashtag is required.");
                return result;
            }
            this.GetPanel();
            // The source is loaded with the values just entered and its token is cleared before
            // Login(false) runs, so the result shown reflects those values.
            this.f.AccessToken = string.Empty;
            result = this.f.Login(false);
            if (!result) this.lblResult.Text = Translator.Instance.T("The social source login failed.");
            else this.lblResult.Text = Translator.Instance.T("Test connection successfully.");
            return result;
        }

        private void FillCombos()
        {
            EnumDescription.FillEnumCombo(ref this.cboEnumAnchor, typeof(Anchor), true);
            // Selecting the first entry means GetPanel finds a non-null SelectedItem even when
            // SetSource is never called.
            if (this.cboEnumAnchor.Items.Count > 0) this.cboEnumAnchor.SelectedIndex = 0;
            EnumDescription.FillEnumCombo(ref this.cboEnumScale, typeof(ImageScale), true);
            if (this.cboEnumScale.Items.Count > 0) this.cboEnumScale.SelectedIndex = 0;
        }

        private void SetPanel()
        {
            if (f == null) return;
            this.lblTitle.Text = f.GetKey();
            this.lblTitle.Values.Image = Properties.Resources.flickr;
            this.cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(f.Avatar, 16, 16);
            this.txtName.Text = f.Name;
            this.txtEmail.Text = f.Email;
            this.txtPassword.Text = f.Password;
            // NumericUpDown.Value throws if a stored value is outside the designer limits:
            // Interval must be 5 to 86400, LastDays 1 to 30 and MaximunPost 5 to 2000.
            this.nudInterval.Value = f.Interval;
            this.nudLastDays.Value = f.LastDays;
            this.nudMaxPost.Value = f.MaximunPost;
            this.txtTags.Text = f.Tags;
            this.chkMergeImages.Checked = f.MergeAvatar;
            this.chkHideImage.Checked = f.HideImage;
            this.chkHideSender.Checked = f.HideSender;
            this.chkHideBody.Checked = f.HideBody;
            // The combos hold description strings, so the stored enum value is turned into its
            // description before it is selected.
            if (this.cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(f.MergeAvatarPosition);
            if (this.cboEnumScale.Items.Count > 0) cboEnumScale.SelectedItem = EnumDescription.GetDescription(f.MergeAvatarScale);
        }

        private void GetPanel()
        {
            if (f == null) return;
            f.Name = this.txtName.Text;
            f.Email = this.txtEmail.Text;
            f.Password = this.txtPassword.Text;
            f.Interval = (int)this.nudInterval.Value;
            f.LastDays = (int)this.nudLastDays.Value;
            f.MaximunPost = (int)this.nudMaxPost.Value;
            f.Tags = this.txtTags.Text;
            f.MergeAvatar = this.chkMergeImages.Checked;
            f.HideImage = this.chkHideImage.Checked;
            f.HideSender = this.chkHideSender.Checked;
            f.HideBody = this.chkHideBody.Checked;
            // This reverses the mapping from description text back to the enum value. When nothing
            // is selected, the source keeps its previous value.
            if (this.cboEnumAnchor.SelectedItem != null) f.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), Convert.ToString(this.cboEnumAnchor.SelectedItem));
            if (this.cboEnumScale.SelectedItem != null) f.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(this.cboEnumScale.SelectedItem));
        }

        #endregion

        private void cmdAvatar_Click(object sender, EventArgs e)
        {
            if (this.cmdAvatar == null) return;
            using (OpenFileDialog op = new OpenFileDialog())
            {
                op.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|Tga files (*.tga)|*.TGA|Flash Swf files (*.swf)|*.SWF|Bitmap files (*.bmp)|*.BMP|Jpeg files (*.jpg)|*.JPG;*.JPEG|Gif files (*.gif)|*.GIF|Png files (*.png)|*.PNG|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|Ico files (*.ico)|*.ICO|Wmf files (*.wmf)|*.WMF|Emf files (*.emf)|*.EMF|Exif files (*.exif)|*.EXIF";
                op.FilterIndex = 0;
                if (op.ShowDialog() == DialogResult.OK)
                {
                    if (!string.IsNullOrEmpty(op.FileName))
                    {
                        // The source stores the avatar returned by GetAvatar(fileName), while a
                        // second call with 16, 16 gives the button its small image.
                        if (f != null) f.Avatar = PluginSingleton.GetAvatar(op.FileName);
                        this.cmdAvatar.Values.Image = PluginSingleton.GetAvatar(op.FileName, 16, 16);
                    }
                }
            }
        }

        private void txtTags_Leave(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(this.txtTags.Text)) return;
            // Removes every "#" and puts a single one in front, so "cat#dog" becomes "#catdog" and
            // "##x" becomes "#x". An empty box stays empty, and Test then rejects it.
            this.txtTags.Text = this.txtTags.Text.Replace("#", string.Empty).Insert(0, "#");
        }

        private void cmdTest_Click(object sender, EventArgs e)
        {
            // Only failures are logged, under the control's Name; the detailed reason has already
            // been shown in lblResult by Test.
            if (!Test()) LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
        }

    }
}

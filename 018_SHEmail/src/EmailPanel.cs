/*
 * Edits an Email source through a settings panel. SetSource keeps the object in em and copies its
 * fields into the controls. GetSource and Test copy the control values back into it, and Test
 * checks the required fields before trying a login. The constructor builds the controls, registers
 * the translated texts and fills the anchor and scale combos, so the combos already hold their
 * items when SetPanel later restores their selections. When em is null, SetPanel and GetPanel do
 * nothing and GetSource returns null.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.XPath;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;
using ComponentFactory.Krypton.Toolkit;

namespace SHEmail {
    public partial class EmailPanel : UserControl, SocialHubLibrary.ISourcePanel {
        /// <summary>
        /// The source being edited, shared by every method here; it is null until SetSource
        /// receives an Email and becomes null again if it receives any other type.
        /// </summary>
        private Email em;

        /// <summary>
        /// InitializeComponent must run first because the language lambdas and FillCombos both
        /// write into controls it creates.
        /// </summary>
        public EmailPanel() {
            this.InitializeComponent();
            this.InitializeLanguage();
            this.FillCombos();
		}

        /// <summary>
        /// Each Push hands Translator a key and a lambda that writes T(key) into one control, so
        /// every caption goes through the translator.
        /// </summary>
        private void InitializeLanguage() {
            Translator.Instance.Push<string>(k => lblName.Values.Text = Translator.Instance.T(k), "Source Name");
            Translator.Instance.Push<string>(k => lblMaxPost.Values.Text = Translator.Instance.T(k), "Limit");
            Translator.Instance.Push<string>(k => lblInterval.Values.Text = Translator.Instance.T(k), "Refresh seconds");
            Translator.Instance.Push<string>(k => lblHost.Values.Text = Translator.Instance.T(k), "IMAP Host");
            Translator.Instance.Push<string>(k => lblPassword.Values.Text = Translator.Instance.T(k), "Password");
            Translator.Instance.Push<string>(k => lblUsername.Values.Text = Translator.Instance.T(k), "Username");
            Translator.Instance.Push<string>(k => lblPort.Values.Text = Translator.Instance.T(k), "Port");
            Translator.Instance.Push<string>(k => chkSSL.Text = Translator.Instance.T(k), "SSL");
            Translator.Instance.Push<string>(k => lblLastDays.Values.Text = Translator.Instance.T(k), "Last days");
            Translator.Instance.Push<string>(k => lblAttention.Values.Text = Translator.Instance.T(k), "* parameters are obligatory");
            Translator.Instance.Push<string>(k => cmdTest.Text = Translator.Instance.T(k), "Test");
            Translator.Instance.Push<string>(k => chkMergeImages.Text = Translator.Instance.T(k), "Merge avatar with message image");
            Translator.Instance.Push<string>(k => chkHideImage.Text = Translator.Instance.T(k), "Hide image");
            Translator.Instance.Push<string>(k => chkHideSender.Text = Translator.Instance.T(k), "Hide sender");
            Translator.Instance.Push<string>(k => chkHideBody.Text = Translator.Instance.T(k), "Hide body");
		}

        #region ISourcePanel Members

        public void SetSource(SocialHubLibrary.ISource source) {
            // The as cast yields null for a non-Email source, and the early return then leaves the
            // controls showing whatever they held before.
            em = source as Email;

            if (em == null)
                return;

            SetPanel();
		}

        public ISource GetSource() {
            // Copying the controls into em before returning it means the caller gets the user's
            // unsaved edits.
            GetPanel();

            return em;
		}

        /// <summary>
        /// Gives Invoke a typed delegate so Test can re-enter itself on the UI thread.
        /// </summary>
        private delegate Boolean TestCallback();

        public Boolean Test() {

            if (this.InvokeRequired) {
                try {
                    // Off the UI thread, Test runs itself again on the control's thread and
                    // unboxes the bool. Any exception from that call is reported as false.
                    return (bool) this.Invoke(new TestCallback(Test));
                } catch { return false; }
            } else {
                lblResult.Text = String.Empty;
                Boolean ret = false;

                // The checks run in this order: source, name, username, host, password. The first
                // failure focuses its field, shows its message and skips the login.
                if (em == null) {
                    lblResult.Text = Translator.Instance.T("The social source is null or empty.");

                    return ret;
                }

                if (String.IsNullOrEmpty(txtName.Text)) {
                    txtName.Focus();
                    lblResult.Text =Translator.Instance.T( "The social source name is required.");

                    return ret;
                }

                if (String.IsNullOrEmpty(txtUsername.Text)) {
                    txtUsername.Focus();
                    lblResult.Text =Translator.Instance.T( "The username is required.");

                    return ret;
                }

                if (String.IsNullOrEmpty(txtHost.Text)) {
                    txtHost.Focus();
                    lblResult.Text =Translator.Instance.T( "The host is required.");

                    return ret;
                }

                if (String.IsNullOrEmpty(txtPassword.Text)) {
                    txtPassword.Focus();
                    lblResult.Text =Translator.Instance.T( "The password is required.");

                    return ret;
                }

                // Get the parameters
                this.GetPanel();

                // Test ...
                ret = em.Login(false);

                // A failed login only sets the result text; logging it is left to the caller, as
                // in cmdTest_Click.
                if (!ret)
                    lblResult.Text = Translator.Instance.T("The social source login failed.");
                else 
                    lblResult.Text = Translator.Instance.T("Test connection successfully.");

                return ret;
            }
        }
        #endregion

        /// <summary>
        /// Selecting index 0 gives each combo a default, so GetPanel finds a SelectedItem whenever
        /// the list has items.
        /// </summary>
        private void FillCombos() {
            EnumDescription.FillEnumCombo(ref cboEnumAnchor, typeof(Anchor), true);
            if (cboEnumAnchor.Items.Count > 0)
                cboEnumAnchor.SelectedIndex = 0;
            EnumDescription.FillEnumCombo(ref cboEnumScale, typeof(ImageScale), true);
            if (cboEnumScale.Items.Count > 0)
                cboEnumScale.SelectedIndex = 0;
        }
        
        /// <summary>
        /// Field values must fit the ranges the designer set on the numeric controls: Interval
        /// 5–86400, Limit and Port 5–2000, LastDays 1–30. Port 993, for example, fits.
        /// </summary>
        private void SetPanel() {
            if (em == null)
                return;

            lblTitle.Text = em.GetKey();
            lblTitle.Values.Image = global::SHEmail.Properties.Resources.email;
            cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(em.Avatar, 16, 16);
            txtName.Text = em.Name;
            txtHost.Text = em.Host;
            txtUsername.Text = em.Username;
            txtPassword.Text = em.Password;
            nudInterval.Value = em.Interval;
            nudMaxPost.Value = em.Limit;
            nudPort.Value = em.Port;
            chkSSL.Checked = em.SSL;
            chkMergeImages.Checked = em.MergeAvatar;
            chkHideImage.Checked = em.HideImage;
            chkHideSender.Checked = em.HideSender;
            chkHideBody.Checked = em.HideBody;
            nudLastDays.Value = em.LastDays;
            // The combos hold enum descriptions, so the stored enum value is turned into its
            // description text before it is selected.
            if (cboEnumAnchor.Items.Count > 0)
                cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(em.MergeAvatarPosition);
            if (cboEnumScale.Items.Count > 0)
                cboEnumScale.SelectedItem = EnumDescription.GetDescription(em.MergeAvatarScale);
        }

        /// <summary>
        /// Decimal control values are cast to int, and the combo texts are mapped back to enum
        /// values through EnumDescription.GetValue.
        /// </summary>
        private void GetPanel() {
            if (em == null)
                return;

            em.Name = txtName.Text;
            em.Host = txtHost.Text;
            em.Username = txtUsername.Text;
            em.Password = txtPassword.Text;
            em.Interval = (int) nudInterval.Value;
            em.Limit = (int) nudMaxPost.Value;
            em.Port = (int) nudPort.Value;
            em.SSL = chkSSL.Checked;
            em.MergeAvatar = chkMergeImages.Checked;
            em.HideImage = chkHideImage.Checked;
            em.HideSender = chkHideSender.Checked;
            em.HideBody = chkHideBody.Checked;
            em.LastDays = (int) nudLastDays.Value;
            // A null selection leaves the stored enum value unchanged.
            if (cboEnumAnchor.SelectedItem != null)
                em.MergeAvatarPosition = (Anchor) EnumDescription.GetValue(typeof(Anchor), Convert.ToString(cboEnumAnchor.SelectedItem));
            if (cboEnumScale.SelectedItem != null)
                em.MergeAvatarScale = (ImageScale) EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(cboEnumScale.SelectedItem));
		}

        private void cmdAvatar_Click(object sender, EventArgs e) {
            if (cmdAvatar == null)
                return;

            // The using block disposes the dialog even if loading the image throws.
            using (OpenFileDialog oFileDlg = new OpenFileDialog()) {
				oFileDlg.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF" +
					"|Tga files (*.tga)|*.TGA" +
					"|Flash Swf files (*.swf)|*.SWF" +
					"|Bitmap files (*.bmp)|*.BMP" +
					"|Jpeg files (*.jpg)|*.JPG;*.JPEG" +
					"|Gif files (*.gif)|*.GIF" +
					"|Png files (*.png)|*.PNG" +
					"|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF" +
					"|Ico files (*.ico)|*.ICO" +
					"|Wmf files (*.wmf)|*.WMF" +
					"|Emf files (*.emf)|*.EMF" +
					"|Exif files (*.exif)|*.EXIF";
                oFileDlg.FilterIndex = 0;

                if (oFileDlg.ShowDialog() == DialogResult.OK) {
                    if (!String.IsNullOrEmpty(oFileDlg.FileName)) {
                        // em stores the image from the full GetAvatar overload, while the button
                        // shows a 16x16 copy; with em null, only the button changes.
                        if (em != null)
                            em.Avatar = PluginSingleton.GetAvatar(oFileDlg.FileName);
                        cmdAvatar.Values.Image = PluginSingleton.GetAvatar(oFileDlg.FileName, 16, 16);
                    }
                }
            }
		}

		private void cmdTest_Click(object sender, EventArgs e) {
            // Test has already written the reason to lblResult; this adds a log entry tagged with
            // the control's Name.
            if (!Test()) {
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
			}
		}
    }
}

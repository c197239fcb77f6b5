/*
 * Edits a CustomWebSite source through a WinForms user control. SetSource keeps the incoming
 * ISource only when it is a CustomWebSite and copies its fields into the controls through
 * SetPanel. GetSource and Test copy the controls back into that object through GetPanel before
 * returning it or logging in. The constructor fills the "Consider As" combo with the sources found
 * by ReflectionHelper.GetSources, each item tagged with its ISource, and fills the two enum
 * combos. The avatar field holds the full-size image, while cmdAvatar shows only a 16x16 copy of
 * it.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using ComponentFactory.Krypton.Toolkit;

using TelneRel;
using TelneRel.Logger;

using SocialHubLibrary;

#endregion Using Directives

namespace SHCustomWebSite
{
    public partial class CustomWebSitePanel 
        : UserControl, ISourcePanel
    {

        /// <summary>
        /// Lets Test call itself again through Control.Invoke when it is reached from a thread
        /// other than the UI thread.
        /// </summary>
        private delegate bool TestCallback();

        /// <summary>
        /// The source being edited. It stays null until SetSource receives a CustomWebSite, and the
        /// methods that touch its members check for null first.
        /// </summary>
        private CustomWebSite cws = null;

        /// <summary>
        /// Full-size avatar that GetPanel writes back to cws.Avatar. It is set by the file dialog,
        /// by SetPanel or by the Consider As selection handler.
        /// </summary>
        private Image avatar = null;

        public CustomWebSitePanel()
        {
            #region Constructor

            // InitializeComponent has to run first, because InitializeLanguage and FillCombos both
            // use the controls it creates.
            InitializeComponent();

            InitializeLanguage();

            FillCombos();

            #endregion Constructor

        }
        private void InitializeLanguage()
        {
            #region Translator

            // Each Push pairs a lambda that writes Translator.Instance.T of the key into one
            // control with the English text used as the key.
            Translator.Instance.Push<string>(x => lblName.Values.Text = Translator.Instance.T(x), "Source Name");
            Translator.Instance.Push<string>(x => lblFilter.Values.Text = Translator.Instance.T(x), "Base URL");
            Translator.Instance.Push<string>(x => lblConsiderAs.Values.Text = Translator.Instance.T(x), "Consider As");
            Translator.Instance.Push<string>(x => lblAttention.Values.Text = Translator.Instance.T(x), "* parameters are obligatory");
            
            Translator.Instance.Push<string>(x => cmdTest.Text = Translator.Instance.T(x), "Test");
            Translator.Instance.Push<string>(x => chkMergeImages.Text = Translator.Instance.T(x), "Merge avatar with message image");
            Translator.Instance.Push<string>(x => chkHideImage.Text = Translator.Instance.T(x), "Hide image");
            Translator.Instance.Push<string>(x => chkHideSender.Text = Translator.Instance.T(x), "Hide sender");
            
            Translator.Instance.Push<string>(x => chkHideBody.Text = Translator.Instance.T(x), "Hide body");

            #endregion Translator
        }

        /// <summary>
        /// Any source that is not a CustomWebSite leaves cws null and the controls unchanged, so a
        /// later GetSource returns null.
        /// </summary>
        public void SetSource(ISource source)
        {
            #region SetSource

            this.cws = (source as CustomWebSite);

            if (this.cws == null)
                return;

            this.SetPanel();

            #endregion SetSource
        }
        public ISource GetSource()
        {
            #region GetSource

            // Writes the on-screen values into cws before handing it out. When cws is null,
            // GetPanel does nothing and null is returned.
            this.GetPanel();
            return cws;

            #endregion GetSource
        }

        public bool Test()
        {
            #region Test

            // Off the UI thread, Test runs itself again on the UI thread and returns that result.
            // Any exception raised through Invoke is swallowed and reported as false.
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

            lblResult.Text = string.Empty;

            bool res = false;

            if (this.cws == null)
            {
                lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                return res;
            }

            // An empty name stops the test before anything is copied into cws, and focus moves to
            // the name box.
            if (string.IsNullOrEmpty(txtName.Text))
            {
                txtName.Focus();

                lblResult.Text = Translator.Instance.T("The social source name is required.");
                return res;
            }

            // Copies the controls into cws first, so Login works with what is on screen. The
            // source keeps these values even when the login fails.
            this.GetPanel();

            res = this.cws.Login(false);

            if (!res)
                lblResult.Text = Translator.Instance.T("The social source login failed.");
            else
                lblResult.Text = Translator.Instance.T("Test connection successfully.");

            return res;

            #endregion Test
        }

        /// <summary>
        /// Builds one item for each non-null source. Each item takes its text from ToString, a
        /// 16x16 image, and a Tag holding the ISource, which GetTcpCommand, SetTcpCommand and the
        /// selection handler read back. A null source list gives an empty list.
        /// </summary>
        private List<KryptonListItem> GetSourceItems()
        {
            #region GetSourceItems

            List<KryptonListItem> lstResult = new List<KryptonListItem>();

            List<ISource> lstSources = ReflectionHelper.GetSources();

            if (lstSources == null)
                return lstResult;

            foreach (ISource iSource in lstSources)
            {
                if (iSource == null)
                    continue;

                KryptonListItem kApp = new KryptonListItem(iSource.ToString());

                kApp.Image = PluginSingleton.ResizetAvatar(iSource.Avatar, 16, 16);
                kApp.Tag = iSource;

                lstResult.Add(kApp);
            }

            return lstResult;

            #endregion GetSourceItems
        }
        /// <summary>
        /// Returns the first combo item whose tagged source has a TcpCommand equal to tcp. The
        /// two-argument string.Compare is case-sensitive and culture-sensitive. It returns null for
        /// an empty combo, an empty tcp or no match, and assigning null to SelectedItem clears the
        /// selection. For example, GetTcpCommand("CUSTOM") returns the item whose source reports
        /// "CUSTOM".
        /// </summary>
        private KryptonListItem GetTcpCommand(string tcp)
        {
            #region GetTcpCommand

            KryptonListItem kResult = null;

            if (this.cboConsiderAs.Items.Count == 0)
                return kResult;

            if (string.IsNullOrEmpty(tcp))
                return kResult;

            foreach (KryptonListItem kItem in cboConsiderAs.Items)
            {
                if (kItem == null || kItem.Tag == null)
                    continue;
                
                ISource iSource = kItem.Tag as ISource;

                if (iSource == null || string.IsNullOrEmpty(iSource.TcpCommand))
                    continue;

                // (0) if both strings are equal.
                // (<0) if s1 is less than s2.
                // (>0) if s1 is greater than s2.
                if (string.Compare(iSource.TcpCommand, tcp) != 0)
                    continue;

                kResult = kItem;
                iSource = null;
                break;
            }

            return kResult;

            #endregion GetTcpCommand
        }
        /// <summary>
        /// Reads the TcpCommand of the source behind the selected combo item. Any missing link (no
        /// items, no selection, no tag, or an empty command) yields string.Empty.
        /// </summary>
        private string SetTcpCommand()
        {
            #region SetTcpCommand

            string tcp = string.Empty;

            if (this.cboConsiderAs.Items.Count == 0)
                return tcp;

            if (this.cboConsiderAs.SelectedItem == null)
                return tcp;

            KryptonListItem kSelItem = this.cboConsiderAs.SelectedItem as KryptonListItem;

            if (kSelItem == null || kSelItem.Tag == null)
                return tcp;

            ISource iSource = kSelItem.Tag as ISource;

            if (iSource == null || string.IsNullOrEmpty(iSource.TcpCommand))
                return tcp;

            tcp = iSource.TcpCommand;

            iSource = null;
            kSelItem = null;

            return tcp;
            #endregion SetTcpCommand
        }

        private void FillCombos()
        {
            #region FillCombos

            // Selecting the "CUSTOM" item fires cboConsiderAs_SelectedIndexChanged, which loads
            // that source's avatar into the button. This gives a fresh panel a default avatar
            // before any source is set.
            this.cboConsiderAs.Items.AddRange(this.GetSourceItems().ToArray());

            if (this.cboConsiderAs.Items.Count > 0)
                this.cboConsiderAs.SelectedItem = this.GetTcpCommand("CUSTOM");

            // Fills the combo with enum description strings. SetPanel selects by GetDescription
            // and GetPanel converts back with GetValue, so all three must use the same strings.
            // Index 0 is the default.
            EnumDescription.FillEnumCombo(ref this.cboEnumAnchor, typeof(Anchor), true);

            if (this.cboEnumAnchor.Items.Count > 0)
                this.cboEnumAnchor.SelectedIndex = 0;

            EnumDescription.FillEnumCombo(ref this.cboEnumScale, typeof(ImageScale), true);

            if (this.cboEnumScale.Items.Count > 0)
                this.cboEnumScale.SelectedIndex = 0;

            #endregion FillCombos
        }
        /// <summary>
        /// The Consider As selection is made before the avatar lines on purpose. Changing the
        /// selection fires the handler, which replaces avatar and the button image with the chosen
        /// source's avatar. Assigning cws.Avatar afterwards restores the saved one.
        /// </summary>
        private void SetPanel()
        {
            #region SetPanel

            if (cws == null)
                return;

            lblTitle.Text = cws.GetKey();
            lblTitle.Values.Image = global::SHCustomWebSite.Properties.Resources.customwebsite;

            if (this.cboConsiderAs.Items.Count > 0)
                cboConsiderAs.SelectedItem = GetTcpCommand(cws.TcpCommand);

            this.avatar = cws.Avatar;
            cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(cws.Avatar, 16, 16);

            txtName.Text = cws.Name;
            txtFilter.Text = cws.Filter;
            chkMergeImages.Checked = cws.MergeAvatar;
            chkHideImage.Checked = cws.HideImage;
            chkHideSender.Checked = cws.HideSender;
            chkHideBody.Checked = cws.HideBody;

            // Selects by description string. If no item matches, the current selection stays as it
            // is.
            if (this.cboEnumAnchor.Items.Count > 0)
                this.cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(cws.MergeAvatarPosition);

            if (this.cboEnumScale.Items.Count > 0)
                this.cboEnumScale.SelectedItem = EnumDescription.GetDescription(cws.MergeAvatarScale);

            #endregion SetPanel
        }
        /// <summary>
        /// The reverse of SetPanel: copies every control into cws. It is called by GetSource and
        /// Test.
        /// </summary>
        private void GetPanel()
        {
            #region GetPanel

            if (this.cws == null)
                return;

            this.cws.Name = txtName.Text;
            this.cws.Filter = txtFilter.Text;
            this.cws.MergeAvatar = chkMergeImages.Checked;

            this.cws.HideImage = this.chkHideImage.Checked;
            this.cws.HideSender = this.chkHideSender.Checked;
            this.cws.HideBody = this.chkHideBody.Checked;

            if (cboEnumAnchor.SelectedItem != null)
                cws.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), Convert.ToString(cboEnumAnchor.SelectedItem));

            if (cboEnumScale.SelectedItem != null)
                cws.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(cboEnumScale.SelectedItem));

            // TcpCommand is overwritten only when an item is selected, and with no selection the
            // previous value stays. It can still become empty when the selected source has no
            // TcpCommand.
            if (this.cboConsiderAs.SelectedItem != null)
                this.cws.TcpCommand = SetTcpCommand();

            // Prefers the full-size avatar. When that is null, the 16x16 image shown on the button
            // is saved instead.
            cws.Avatar = this.avatar ?? this.cmdAvatar.Values.Image;

            #endregion GetPanel
        }

        private void cmdAvatar_Click(object sender, EventArgs e)
        {
            #region cmdAvatar_Click

            if (cmdAvatar == null)
                return;

            using (OpenFileDialog openFileDialog1 = new OpenFileDialog())
            {
                openFileDialog1.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF" +
                                         "|Tga files (*.tga)|*.TGA|Flash Swf files (*.swf)|*.SWF|Bitmap files (*.bmp)|*.BMP|Jpeg files (*.jpg)|*.JPG;*.JPEG|Gif files (*.gif)|*.GIF|Png files (*.png)|*.PNG" +
                                         "|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|Ico files (*.ico)|*.ICO|Wmf files (*.wmf)|*.WMF|Emf files (*.emf)|*.EMF|Exif files (*.exif)|*.EXIF";
                openFileDialog1.FilterIndex = 0;

                if (openFileDialog1.ShowDialog() == DialogResult.OK)
                {
                    if (!string.IsNullOrEmpty(openFileDialog1.FileName))
                    {
                        // The full-size image goes to cws immediately, without waiting for
                        // GetPanel. The button gets its own 16x16 image loaded again from the same
                        // file.
                        this.avatar = PluginSingleton.GetAvatar(openFileDialog1.FileName);
                        if (this.cws != null)
                            this.cws.Avatar = this.avatar;

                        cmdAvatar.Values.Image = PluginSingleton.GetAvatar(openFileDialog1.FileName, 16, 16);
                    }
                }
            }

            #endregion cmdAvatar_Click
        }

        /// <summary>
        /// Runs on user selection and also when FillCombos or SetPanel set SelectedItem. A source
        /// without an avatar leaves the current avatar untouched.
        /// </summary>
        private void cboConsiderAs_SelectedIndexChanged(object sender, EventArgs e)
        {
            #region cboConsiderAs_SelectedIndexChanged

            if (this.cboConsiderAs.Items.Count == 0)
                return;

            if (cboConsiderAs.SelectedItem == null)
                return;

            KryptonListItem kSelItem = cboConsiderAs.SelectedItem as KryptonListItem;

            if (kSelItem == null || kSelItem.Tag == null)
                return;

            ISource iSource = kSelItem.Tag as ISource;

            if (iSource == null || iSource.Avatar == null)
                return;

            this.avatar = iSource.Avatar;
            this.cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(iSource.Avatar, 16, 16);
            iSource = null;
            #endregion cboConsiderAs_SelectedIndexChanged
        }
        /// <summary>
        /// Test has already put the reason in lblResult. The log entry only records the control's
        /// Name with a warning.
        /// </summary>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            #region cmdTest_Click

            if (!this.Test())
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.WARNING, 
                    this.Name + " test connection failed."));

            #endregion cmdTest_Click
        }
    }
}

/*
 * A WinForms panel for viewing and editing the settings of a Facebook source object. SetSource
 * stores the source and copies its values into the controls through SetPanel. GetSource and a
 * successful validation in Test copy the control values back through GetPanel, so edits reach the
 * source only at those points. Test checks the required fields, then tries a login and shows the
 * outcome in lblResult; it reruns itself on the UI thread when called from another thread. The
 * avatar button loads an image file into the source and shows a small copy on the button.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TelneRel;
using TelneRel.Logger;
using TelneRel.Functions.Validation;
using ComponentFactory.Krypton.Toolkit;
using FacebookWrapper;
using FacebookWrapper.ObjectModel;
using SocialHubLibrary;

namespace SHFacebook
{
    /// <summary>
    /// Facebook configuration panel.
    /// </summary>
    public class FacebookPanel : UserControl, ISourcePanel
    {

        #region Class Variables

        /// <summary>
        /// The source being edited. It is null until SetSource receives a Facebook instance.
        /// SetPanel, GetPanel, Test and the avatar handler all read or change this same object, and
        /// GetSource returns it after GetPanel has written to it.
        /// </summary>
        private Facebook fb = null;
        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudInterval;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblInterval;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblLastDays;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtPassword;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblPassword;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtEmail;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblEmail;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblMaxPost;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudLastDays;
        private ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown nudMaxPost;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblResult;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAttention;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdTest;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdAvatar;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkSearchForNewsFeeds;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtFanPageName;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkFanPage;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkMergeImages;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumAnchor;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideBody;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideSender;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHideImage;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEnumScale;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblFanPageNote;
        private System.ComponentModel.IContainer components = null;

        #endregion Class Variables

        #region Constructors

        /// <summary>
        /// Initiallize the control.
        /// </summary>
        public FacebookPanel()
        {
            // This must run first, because the translation lambdas and FillCombos use controls
            // that are only created here.
            InitializeComponent();

            InitializeLanguage();

            // The combos are filled in the constructor, before any SetSource call, so that
            // SetPanel's Items.Count checks find entries to select.
            FillCombos();
        }

        /// <summary>
        /// Each Push hands Translator a setter lambda together with the English key that the lambda
        /// passes through T to get the caption text.
        /// </summary>
        private void InitializeLanguage()
        {
            //Labels
            Translator.Instance.Push(T => lblName.Values.Text = Translator.Instance.T(T), "Source Name");
            Translator.Instance.Push(T => lblMaxPost.Values.Text = Translator.Instance.T(T), "Max posts");
            Translator.Instance.Push(T => lblInterval.Values.Text = Translator.Instance.T(T), "Refresh seconds");
            Translator.Instance.Push(T => lblLastDays.Values.Text = Translator.Instance.T(T), "Last days");
            Translator.Instance.Push(T => lblPassword.Values.Text = Translator.Instance.T(T), "Password");
            Translator.Instance.Push(T => lblEmail.Values.Text = Translator.Instance.T(T), "Email");
            Translator.Instance.Push(T => chkSearchForNewsFeeds.Text = Translator.Instance.T(T), "Search for news feeds");
            Translator.Instance.Push(T => chkFanPage.Text = Translator.Instance.T(T), "Fan page name");
            Translator.Instance.Push(T => lblAttention.Values.Text = Translator.Instance.T(T), "* parameters are obligatory");
            
            Translator.Instance.Push(T => lblFanPageNote.Values.Text = Translator.Instance.T(T), "** The Fan page name is the displayed name and not the page id shown into the URL");
            Translator.Instance.Push(T => cmdTest.Text = Translator.Instance.T(T), "Test");

            Translator.Instance.Push(T => chkMergeImages.Text = Translator.Instance.T(T), "Merge avatar with message image");
            Translator.Instance.Push(T => chkHideImage.Text = Translator.Instance.T(T), "Hide image");
            Translator.Instance.Push(T => chkHideSender.Text = Translator.Instance.T(T), "Hide sender");
            Translator.Instance.Push(T => chkHideBody.Text = Translator.Instance.T(T), "Hide body");
        }

        #endregion Constructors

        #region Public Methods

        /// <summary>
        /// Set the source to configure
        /// </summary>
        /// <param name="source">Instance of source</param>
        public void SetSource(ISource source)
        {
            // The as cast gives null for any source that is not a Facebook one. That overwrites an
            // earlier source and leaves the controls unchanged, so a later GetSource returns null.
            fb = source as Facebook;

            if (fb == null)
                return;

            SetPanel();
        }

        /// <summary>
        /// Get the configured source
        /// </summary>
        public ISource GetSource()
        {
            // Control values are written into the source before it is returned, so the caller
            // receives the current edits.
            GetPanel();
            return fb;
        }

        /// <summary>
        /// Test connection.
        /// </summary>
        /// <returns>Test result</returns>
        public bool Test()
        {
            // Invoke runs Test again on the UI thread and unboxes its bool result. Any exception
            // thrown while marshalling is turned into a false result.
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
                // The label is cleared first so that a result from an earlier test does not stay
                // on screen.
                lblResult.Text = string.Empty;
                bool Ret = false;

                // The checks run in this order and stop at the first failure, which focuses the
                // offending field and shows its message. The fan page name is not checked.
                if (fb == null)
                {
                    lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                    return Ret;
                }
                else if (string.IsNullOrEmpty(txtName.Text))
                {
                    txtName.Focus();
                    lblResult.Text = Translator.Instance.T("The social source name is required.");
                    return Ret;
                }
                else if (string.IsNullOrEmpty(txtEmail.Text))
                {
                    txtEmail.Focus();
                    lblResult.Text = Translator.Instance.T("The email is required.");
                    return Ret;
                }
                else if (!LibValidation.IsEmail(txtEmail.Text))
                {
                    txtEmail.Focus();
                    lblResult.Text = Translator.Instance.T("The email is not correct.");
                    return Ret;
                }
                else if (string.IsNullOrEmpty(txtPassword.Text))
                {
                    txtPassword.Focus();
                    lblResult.Text = Translator.Instance.T("The password is required.");
                    return Ret;
                }

                // Only after validation passes are the form values copied into the source, so a
                // test also commits the edits. AccessToken is emptied before Login(false), so the
                // test never starts with a stored token.
                GetPanel();
                fb.AccessToken = string.Empty;
                Ret = fb.Login(false);

                if (!Ret)
                    lblResult.Text = Translator.Instance.T("The social source login failed.");
                else
                    lblResult.Text = Translator.Instance.T("Test connection successfully.");

                return Ret;
            }
        }

        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Fill the combos.
        /// </summary>
        private void FillCombos()
        {
            // Each combo is filled with the descriptions of an enum's values. Index 0 is then
            // preselected so that GetPanel sees a non-null SelectedItem even for a source that has
            // not been configured yet.
            EnumDescription.FillEnumCombo(ref cboEnumAnchor, typeof(Anchor), true);

            if (cboEnumAnchor.Items.Count > 0)
                cboEnumAnchor.SelectedIndex = 0;

            EnumDescription.FillEnumCombo(ref cboEnumScale, typeof(ImageScale), true);

            if (cboEnumScale.Items.Count > 0)
                cboEnumScale.SelectedIndex = 0;
        }

        /// <summary>
        /// Set source into panel
        /// </summary>
        private void SetPanel()
        {
            if (fb == null)
                return;

            lblTitle.Text = fb.GetKey();
            lblTitle.Values.Image = Properties.Resources.facebook;
            // The source keeps the full avatar image; the button only shows a copy resized to
            // 16x16.
            cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(fb.Avatar, 16, 16);
            txtName.Text = fb.Name;
            txtEmail.Text = fb.Email;
            txtPassword.Text = fb.Password;
            // Assigning a value outside a NumericUpDown's range throws. The ranges are Interval 5
            // to 86400, LastDays 1 to 30 and MaximunPost 5 to 2000. For example, a source with
            // LastDays 45 would throw here and stop SetPanel partway.
            nudInterval.Value = (decimal)fb.Interval;
            nudLastDays.Value = (decimal)fb.LastDays;
            nudMaxPost.Value = (decimal)fb.MaximunPost;
            chkSearchForNewsFeeds.Checked = fb.SearchForNewsFeeds;
            chkFanPage.Checked = fb.FanPageMode;
            txtFanPageName.Text = fb.FanPageName;
            chkMergeImages.Checked = fb.MergeAvatar;
            chkHideImage.Checked = fb.HideImage;
            chkHideSender.Checked = fb.HideSender;
            chkHideBody.Checked = fb.HideBody;

            // Items are the description strings produced by FillEnumCombo, so each enum value is
            // selected through its description text.
            if (cboEnumAnchor.Items.Count > 0)
                cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(fb.MergeAvatarPosition);

            if (cboEnumScale.Items.Count > 0)
                cboEnumScale.SelectedItem = EnumDescription.GetDescription(fb.MergeAvatarScale);
        }

        /// <summary>
        /// Set panel into source
        /// </summary>
        private void GetPanel()
        {
            if (fb == null)
                return;

            fb.Name = txtName.Text;
            fb.Email = txtEmail.Text;
            fb.Password = txtPassword.Text;
            // The decimal to int cast drops any fraction. The designer sets no decimal places, so
            // the values are whole numbers anyway.
            fb.Interval = (int)nudInterval.Value;
            fb.LastDays = (int)nudLastDays.Value;
            fb.MaximunPost = (int)nudMaxPost.Value;
            fb.SearchForNewsFeeds = chkSearchForNewsFeeds.Checked;
            fb.FanPageMode = chkFanPage.Checked;
            // Only the fan page name is trimmed; every other text field is stored exactly as
            // typed.
            fb.FanPageName = txtFanPageName.Text.Trim();
            fb.MergeAvatar = chkMergeImages.Checked;
            fb.HideImage = chkHideImage.Checked;
            fb.HideSender = chkHideSender.Checked;
            fb.HideBody = chkHideBody.Checked;

            // The selected description string is mapped back to its enum value. With no selection,
            // the source keeps its previous position.
            if (cboEnumAnchor.SelectedItem != null )
                fb.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), Convert.ToString(cboEnumAnchor.SelectedItem));

            if (cboEnumScale.SelectedItem != null)
                fb.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(cboEnumScale.SelectedItem));
        }

        /// <summary>
        /// Change avatar picture.
        /// </summary>
        private void cmdAvatar_Click(object sender, System.EventArgs e)
        {
            if (cmdAvatar == null)
                return;

            using (System.Windows.Forms.OpenFileDialog Ofd = new System.Windows.Forms.OpenFileDialog())
            {
                Ofd.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|Tga files (*.tga)|*.TGA|Flash Swf files (*.swf)|*.SWF|Bitmap files (*.bmp)|*.BMP|Jpeg files (*.jpg)|*.JPG;*.JPEG|Gif files (*.gif)|*.GIF|Png files (*.png)|*.PNG|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|Ico files (*.ico)|*.ICO|Wmf files (*.wmf)|*.WMF|Emf files (*.emf)|*.EMF|Exif files (*.exif)|*.EXIF";
                Ofd.FilterIndex = 0;

                if (Ofd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    if (!string.IsNullOrEmpty(Ofd.FileName))
                    {
                        if (fb != null)
                            fb.Avatar = PluginSingleton.GetAvatar(Ofd.FileName);

                        cmdAvatar.Values.Image = PluginSingleton.GetAvatar(Ofd.FileName, 16, 16);
                    }
                }
            }
        }


        /// <summary>
        /// Test connection.
        /// </summary>
        private void cmdTest_Click(object sender, System.EventArgs e)
        {
            // Test has already shown its own message in the panel, so this handler only adds an
            // error log entry when the test fails.
            if (!Test())
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name +" test connection failed."));
        }

        #endregion Private Methods

        #region Components Methods

        /// <summary>
        /// Execute when the source panel is closed.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // Only the components container is disposed here; child controls are disposed by the
            // base UserControl through its Controls collection.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds and lays out every control. The NumericUpDown Minimum and Maximum set here are
        /// the bounds that SetPanel must respect when it assigns values.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            this.cboEnumScale = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.chkHideBody = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkHideSender = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.cboEnumAnchor = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            this.txtFanPageName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.chkFanPage = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkSearchForNewsFeeds = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.cmdAvatar = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudMaxPost = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.nudLastDays = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblMaxPost = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.nudInterval = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
            this.lblInterval = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.lblLastDays = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtPassword = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblPassword = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.txtEmail = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            this.lblEmail = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            this.chkHideImage = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.chkMergeImages = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            this.lblFanPageNote = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.cboEnumScale);
            this.pnlMain.Controls.Add(this.chkHideBody);
            this.pnlMain.Controls.Add(this.chkHideSender);
            this.pnlMain.Controls.Add(this.cboEnumAnchor);
            this.pnlMain.Controls.Add(this.txtFanPageName);
            this.pnlMain.Controls.Add(this.chkFanPage);
            this.pnlMain.Controls.Add(this.chkSearchForNewsFeeds);
            this.pnlMain.Controls.Add(this.cmdAvatar);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Controls.Add(this.nudMaxPost);
            this.pnlMain.Controls.Add(this.nudLastDays);
            this.pnlMain.Controls.Add(this.lblMaxPost);
            this.pnlMain.Controls.Add(this.nudInterval);
            this.pnlMain.Controls.Add(this.lblInterval);
            this.pnlMain.Controls.Add(this.lblLastDays);
            this.pnlMain.Controls.Add(this.txtPassword);
            this.pnlMain.Controls.Add(this.lblPassword);
            this.pnlMain.Controls.Add(this.txtEmail);
            this.pnlMain.Controls.Add(this.lblEmail);
            this.pnlMain.Controls.Add(this.chkHideImage);
            this.pnlMain.Controls.Add(this.chkMergeImages);
            this.pnlMain.Controls.Add(this.lblFanPageNote);
            this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate;
            this.pnlMain.Size = new System.Drawing.Size(550, 414);
            this.pnlMain.TabIndex = 0;
            // 
            // cboEnumScale
            // 
            this.cboEnumScale.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cboEnumScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumScale.DropDownWidth = 154;
            this.cboEnumScale.Location = new System.Drawing.Point(489, 318);
            this.cboEnumScale.Name = "cboEnumScale";
            this.cboEnumScale.Size = new System.Drawing.Size(47, 21);
            this.cboEnumScale.TabIndex = 56;
            // 
            // chkHideBody
            // 
            this.chkHideBody.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideBody.Location = new System.Drawing.Point(343, 280);
            this.chkHideBody.Name = "chkHideBody";
            this.chkHideBody.Size = new System.Drawing.Size(116, 29);
            this.chkHideBody.TabIndex = 47;
            this.chkHideBody.Values.Text = "Hide body";
            // 
            // chkHideSender
            // 
            this.chkHideSender.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideSender.Location = new System.Drawing.Point(172, 280);
            this.chkHideSender.Name = "chkHideSender";
            this.chkHideSender.Size = new System.Drawing.Size(130, 29);
            this.chkHideSender.TabIndex = 46;
            this.chkHideSender.Values.Text = "Hide sender";
            // 
            // cboEnumAnchor
            // 
            this.cboEnumAnchor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEnumAnchor.DropDownWidth = 154;
            this.cboEnumAnchor.Location = new System.Drawing.Point(343, 318);
            this.cboEnumAnchor.Name = "cboEnumAnchor";
            this.cboEnumAnchor.Size = new System.Drawing.Size(143, 21);
            this.cboEnumAnchor.TabIndex = 44;
            // 
            // txtFanPageName
            // 
            this.txtFanPageName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFanPageName.Location = new System.Drawing.Point(190, 241);
            this.txtFanPageName.Name = "txtFanPageName";
            this.txtFanPageName.Size = new System.Drawing.Size(346, 20);
            this.txtFanPageName.TabIndex = 32;
            // 
            // chkFanPage
            // 
            this.chkFanPage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkFanPage.Location = new System.Drawing.Point(13, 237);
            this.chkFanPage.Name = "chkFanPage";
            this.chkFanPage.Size = new System.Drawing.Size(176, 29);
            this.chkFanPage.TabIndex = 31;
            this.chkFanPage.Values.ExtraText = "**";
            this.chkFanPage.Values.Text = "Fan page name";
            // 
            // chkSearchForNewsFeeds
            // 
            this.chkSearchForNewsFeeds.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkSearchForNewsFeeds.Location = new System.Drawing.Point(13, 206);
            this.chkSearchForNewsFeeds.Name = "chkSearchForNewsFeeds";
            this.chkSearchForNewsFeeds.Size = new System.Drawing.Size(215, 29);
            this.chkSearchForNewsFeeds.TabIndex = 30;
            this.chkSearchForNewsFeeds.Values.Text = "Search for news feeds";
            this.chkSearchForNewsFeeds.Visible = false;
            // 
            // cmdAvatar
            // 
            this.cmdAvatar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdAvatar.Location = new System.Drawing.Point(511, 38);
            this.cmdAvatar.Name = "cmdAvatar";
            this.cmdAvatar.Size = new System.Drawing.Size(25, 25);
            this.cmdAvatar.TabIndex = 29;
            this.cmdAvatar.Values.Text = "";
            this.cmdAvatar.Click += new System.EventHandler(this.cmdAvatar_Click);
            // 
            // lblTitle
            // 
            this.lblTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTitle.AutoSize = false;
            this.lblTitle.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblTitle.Location = new System.Drawing.Point(3, 3);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(544, 29);
            this.lblTitle.StateCommon.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblTitle.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblTitle.TabIndex = 28;
            this.lblTitle.Values.Text = "";
            // 
            // lblResult
            // 
            this.lblResult.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblResult.Location = new System.Drawing.Point(3, 382);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(544, 29);
            this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 27;
            this.lblResult.Values.Text = "";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblAttention.Location = new System.Drawing.Point(13, 347);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 26;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(215, 356);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new System.Drawing.Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 25;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new System.EventHandler(this.cmdTest_Click);
            // 
            // txtName
            // 
            this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(190, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(315, 20);
            this.txtName.TabIndex = 0;
            // 
            // lblName
            // 
            this.lblName.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblName.Location = new System.Drawing.Point(13, 38);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(140, 29);
            this.lblName.TabIndex = 14;
            this.lblName.Values.ExtraText = "*";
            this.lblName.Values.Text = "Source Name";
            // 
            // nudMaxPost
            // 
            this.nudMaxPost.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nudMaxPost.Increment = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudMaxPost.Location = new System.Drawing.Point(190, 182);
            this.nudMaxPost.Maximum = new decimal(new int[] {
            2000,
            0,
            0,
            0});
            this.nudMaxPost.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.nudMaxPost.Name = "nudMaxPost";
            this.nudMaxPost.Size = new System.Drawing.Size(346, 22);
            this.nudMaxPost.TabIndex = 5;
            this.nudMaxPost.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
            // 
            // nudLastDays
            // 
            this.nudLastDays.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nudLastDays.Increment = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudLastDays.Location = new System.Drawing.Point(190, 124);
            this.nudLastDays.Maximum = new decimal(new int[] {
            30,
            0,
            0,
            0});
            this.nudLastDays.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudLastDays.Name = "nudLastDays";
            this.nudLastDays.Size = new System.Drawing.Size(346, 22);
            this.nudLastDays.TabIndex = 3;
            this.nudLastDays.Value = new decimal(new int[] {
            7,
            0,
            0,
            0});
            // 
            // lblMaxPost
            // 
            this.lblMaxPost.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblMaxPost.Location = new System.Drawing.Point(13, 177);
            this.lblMaxPost.Name = "lblMaxPost";
            this.lblMaxPost.Size = new System.Drawing.Size(102, 29);
            this.lblMaxPost.TabIndex = 9;
            this.lblMaxPost.Values.Text = "Max posts";
            // 
            // nudInterval
            // 
            this.nudInterval.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.nudInterval.Increment = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudInterval.Location = new System.Drawing.Point(190, 153);
            this.nudInterval.Maximum = new decimal(new int[] {
            86400,
            0,
            0,
            0});
            this.nudInterval.Minimum = new decimal(new int[] {
            5,
            0,
            0,
            0});
            this.nudInterval.Name = "nudInterval";
            this.nudInterval.Size = new System.Drawing.Size(346, 22);
            this.nudInterval.TabIndex = 4;
            this.nudInterval.Value = new decimal(new int[] {
            60,
            0,
            0,
            0});
            // 
            // lblInterval
            // 
            this.lblInterval.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblInterval.Location = new System.Drawing.Point(13, 149);
            this.lblInterval.Name = "lblInterval";
            this.lblInterval.Size = new System.Drawing.Size(153, 29);
            this.lblInterval.TabIndex = 6;
            this.lblInterval.Values.Text = "Refresh seconds";
            // 
            // lblLastDays
            // 
            this.lblLastDays.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblLastDays.Location = new System.Drawing.Point(13, 121);
            this.lblLastDays.Name = "lblLastDays";
            this.lblLastDays.Size = new System.Drawing.Size(92, 29);
            this.lblLastDays.TabIndex = 4;
            this.lblLastDays.Values.Text = "Last days";
            // 
            // txtPassword
            // 
            this.txtPassword.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPassword.Location = new System.Drawing.Point(190, 97);
            this.txtPassword.Name = "txtPassword";
            this.txtPassword.PasswordChar = '*';
            this.txtPassword.Size = new System.Drawing.Size(346, 20);
            this.txtPassword.TabIndex = 2;
            // 
            // lblPassword
            // 
            this.lblPassword.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblPassword.Location = new System.Drawing.Point(13, 93);
            this.lblPassword.Name = "lblPassword";
            this.lblPassword.Size = new System.Drawing.Size(107, 29);
            this.lblPassword.TabIndex = 2;
            this.lblPassword.Values.ExtraText = "*";
            this.lblPassword.Values.Text = "Password";
            // 
            // txtEmail
            // 
            this.txtEmail.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtEmail.Location = new System.Drawing.Point(190, 69);
            this.txtEmail.Name = "txtEmail";
            this.txtEmail.Size = new System.Drawing.Size(346, 20);
            this.txtEmail.TabIndex = 1;
            // 
            // lblEmail
            // 
            this.lblEmail.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.lblEmail.Location = new System.Drawing.Point(13, 65);
            this.lblEmail.Name = "lblEmail";
            this.lblEmail.Size = new System.Drawing.Size(72, 29);
            this.lblEmail.TabIndex = 0;
            this.lblEmail.Values.ExtraText = "*";
            this.lblEmail.Values.Text = "Email";
            // 
            // chkHideImage
            // 
            this.chkHideImage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkHideImage.Location = new System.Drawing.Point(13, 280);
            this.chkHideImage.Name = "chkHideImage";
            this.chkHideImage.Size = new System.Drawing.Size(125, 29);
            this.chkHideImage.TabIndex = 45;
            this.chkHideImage.Values.Text = "Hide image";
            // 
            // chkMergeImages
            // 
            this.chkMergeImages.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            this.chkMergeImages.Location = new System.Drawing.Point(13, 312);
            this.chkMergeImages.Name = "chkMergeImages";
            this.chkMergeImages.Size = new System.Drawing.Size(324, 29);
            this.chkMergeImages.TabIndex = 43;
            this.chkMergeImages.Values.Text = "Merge avatar with message image";
            // 
            // lblFanPageNote
            // 
            this.lblFanPageNote.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblFanPageNote.Location = new System.Drawing.Point(190, 258);
            this.lblFanPageNote.Name = "lblFanPageNote";
            this.lblFanPageNote.Size = new System.Drawing.Size(472, 20);
            this.lblFanPageNote.TabIndex = 57;
            this.lblFanPageNote.Values.Text = "** The fan page name is the displayed name and not the page id shown into the URL" +
    "";
            // 
            // FacebookPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "FacebookPanel";
            this.Size = new System.Drawing.Size(550, 414);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Delegate to access thread-safe.
        /// </summary>
        /// <returns>Test result</returns>
        private delegate bool TestCallback();
        #endregion Components Methods

    }
}

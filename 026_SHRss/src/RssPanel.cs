/*
 * A WinForms user control that edits the settings of an Rss source. SetSource binds an Rss object
 * and copies its fields into the controls through SetPanel. GetSource copies the control values
 * back through GetPanel and returns that same object, so edits made in the panel reach the source
 * only when GetSource is called. The avatar button is the exception: it writes the chosen image to
 * the source at once. Test checks the name and URL fields, tries to load the URL as XML, and
 * reports the outcome in lblResult; when called from another thread it re-runs itself on the UI
 * thread.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Xml;
using System.Drawing;

using ComponentFactory.Krypton.Toolkit;

using SocialHubLibrary;
using TelneRel;
using TelneRel.Logger;

namespace SHRss
{
    /// <summary>
    /// Panel for Rss.
    /// </summary>
    public class RssPanel : UserControl, ISourcePanel
    {
        #region Declarations

        /// <summary>
        /// Lets Test re-invoke itself through Control.Invoke and get its bool result back from the
        /// UI thread.
        /// </summary>
        private delegate bool TestCallback();

        /// <summary>
        /// The bound source, null until SetSource receives an Rss. SetPanel and GetPanel do nothing
        /// while it is null, and Test reports an error.
        /// </summary>
        private Rss _rss = null;

        private KryptonPanel pnlMain;
        private KryptonNumericUpDown nudInterval;
        private KryptonLabel lblInterval;
        private KryptonLabel lblItems;
        private KryptonLabel lblFeed;
        private KryptonTextBox txtName;
        private KryptonLabel lblName;
        private KryptonNumericUpDown nudRssFeed;
        private KryptonNumericUpDown nudRssItems;
        private KryptonTextBox txtUrl;
        private KryptonLabel lblUrl;
        private KryptonLabel lblAttention;
        private KryptonButton cmdTest;
        private KryptonLabel lblResult;
        private KryptonLabel lblTitle;
        private KryptonButton cmdAvatar;
        private KryptonCheckBox chkMergeImages;
        private KryptonComboBox cboEnumAnchor;
        private KryptonCheckBox chkHideBody;
        private KryptonCheckBox chkHideSender;
        private KryptonCheckBox chkHideImage;
        private KryptonComboBox cboEnumScale;
        private KryptonCheckBox chkRDFMode;

        /// <summary>
        /// Designer container, released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #endregion

        #region Constructors and Destructors

        /// <summary>
        /// Constructor.
        /// </summary>
        public RssPanel()
        {
            // The order matters: InitializeLanguage and FillCombos use controls that
            // InitializeComponent creates. The combos are filled here, before any SetSource, so
            // SetPanel has items to select from.
            this.InitializeComponent();

            this.InitializeLanguage();

            this.FillCombos();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">True if managed resources should be disposed.</param>
        protected override void Dispose(bool disposing)
        {
            // Managed components are disposed only on the explicit disposing path, not on the
            // finalizer path.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        private void InitializeLanguage()
        {
            // Each Push pairs a text key with a callback that sets one control's caption to
            // Translator.T of that key.
            Translator.Instance.Push(delegate(string x) { lblUrl.Values.Text = Translator.Instance.T(x); }, "Url");
            Translator.Instance.Push(delegate(string x) { lblInterval.Values.Text = Translator.Instance.T(x); }, "Refresh seconds");
            Translator.Instance.Push(delegate(string x) { lblItems.Values.Text = Translator.Instance.T(x); }, "Max items");
            Translator.Instance.Push(delegate(string x) { lblFeed.Values.Text = Translator.Instance.T(x); }, "Max feeds");
            Translator.Instance.Push(delegate(string x) { lblName.Values.Text = Translator.Instance.T(x); }, "Source Name");
            Translator.Instance.Push(delegate(string x) { lblAttention.Values.Text = Translator.Instance.T(x); }, "* parameters are obligatory");
            Translator.Instance.Push(delegate(string x) { cmdTest.Text = Translator.Instance.T(x); }, "Test");
            Translator.Instance.Push(delegate(string x) { chkMergeImages.Text = Translator.Instance.T(x); }, "Merge avatar with message image");
            Translator.Instance.Push(delegate(string x) { chkHideImage.Text = Translator.Instance.T(x); }, "Hide image");
            Translator.Instance.Push(delegate(string x) { chkHideSender.Text = Translator.Instance.T(x); }, "Hide sender");
            Translator.Instance.Push(delegate(string x) { chkHideBody.Text = Translator.Instance.T(x); }, "Hide body");
            Translator.Instance.Push(delegate(string x) { chkRDFMode.Text = Translator.Instance.T(x); }, "RDF");
        }

        /// <summary>
        /// Set the Source of the panel.
        /// </summary>
        /// <param name="source">Source to use.</param>
        public void SetSource(ISource source)
        {
            // The `as` cast yields null for a null source or a non-Rss source. The field is still
            // overwritten, so a later GetSource returns null, and the controls keep whatever they
            // last showed.
            _rss = source as Rss;
            if (_rss == null)
            {
                return;
            }

            this.SetPanel();
        }

        /// <summary>
        /// Get the Source of the panel.
        /// </summary>
        /// <returns>Source in use.</returns>
        public ISource GetSource()
        {
            // Writes the control values into the bound object in place, so the returned instance
            // is the one given to SetSource.
            this.GetPanel();

            return _rss;
        }

        /// <summary>
        /// Test the connection to.
        /// </summary>
        /// <returns>True if test connection successfully.</returns>
        public bool Test()
        {
            // Off the UI thread, the whole test runs again on the UI thread. Any exception from
            // Invoke is reported as a failed test instead of propagating.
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

            // Clears the message from any previous run before validating.
            lblResult.Text = string.Empty;
            bool connect = false;

            if (_rss == null)
            {
                lblResult.Text = Translator.Instance.T("The social source is null or empty.");
                return connect;
            }

            // Validation reads the text boxes, not _rss, so the test reflects unsaved edits. A
            // name of only spaces passes, because only null or empty text is rejected.
            if (string.IsNullOrEmpty(txtName.Text))
            {
                txtName.Focus();

                lblResult.Text = Translator.Instance.T("The social source name is required.");
                return connect;
            }

            if (string.IsNullOrEmpty(txtUrl.Text))
            {
                txtUrl.Focus();

                lblResult.Text = Translator.Instance.T("The URL is required.");
                return connect;
            }

            try
            {
                XmlDocument doc = new XmlDocument();
                // With no resolver, external resources referenced inside the loaded document are
                // not resolved.
                doc.XmlResolver = null;
                // The URL is trimmed only for this load; GetPanel stores the text untrimmed.
                doc.Load(txtUrl.Text.Trim());
                // Success only means the content parsed as XML and has at least one node; no RSS
                // or RDF structure is checked. Any network or parse exception lands in the catch
                // and counts as failure.
                connect = doc.HasChildNodes;
                doc = null;
            }
            catch
            {
                connect = false;
            }

            if (!connect)
            {
                lblResult.Text = Translator.Instance.T("The social source download failed.");
            }
            else
            {
                lblResult.Text = Translator.Instance.T("Test connection successfully.");
            }

            return connect;
        }

        /// <summary>
        /// Fill combo position avatar.
        /// </summary>
        private void FillCombos()
        {
            // Each combo is filled with the enum members' descriptions, and the first item becomes
            // the default for a new source.
            EnumDescription.FillEnumCombo(ref cboEnumAnchor, typeof(Anchor), true);
            // Guarded because setting SelectedIndex to 0 on an empty list would throw.
            if (cboEnumAnchor.Items.Count > 0)
            {
                cboEnumAnchor.SelectedIndex = 0;
            }

            EnumDescription.FillEnumCombo(ref cboEnumScale, typeof(ImageScale), true);
            if (cboEnumScale.Items.Count > 0)
            {
                cboEnumScale.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Setting Source to the panel.
        /// </summary>
        private void SetPanel()
        {
            if (_rss == null)
            {
                return;
            }

            // The title shows the source's key next to the RSS icon from the project resources.
            lblTitle.Text = _rss.GetKey();
            lblTitle.Values.Image = global::SHRss.Properties.Resources.rss;

            // The button shows a 16 by 16 copy of the stored avatar.
            cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(_rss.Avatar, 16, 16);

            txtName.Text = _rss.Name;
            txtUrl.Text = _rss.Url;

            // The controls allow 1 to 1000 for the feed and item limits and 60 to 3600 seconds for
            // the interval, as set in InitializeComponent. Stored values are passed through here
            // without clamping.
            nudRssFeed.Value = _rss.FeedLimit;
            nudRssItems.Value = _rss.ItemsLimit;
            nudInterval.Value = _rss.Interval;

            chkMergeImages.Checked = _rss.MergeAvatar;
            chkHideImage.Checked = _rss.HideImage;
            chkHideSender.Checked = _rss.HideSender;
            chkHideBody.Checked = _rss.HideBody;
            chkRDFMode.Checked = _rss.RDFMode;

            if (cboEnumAnchor.Items.Count > 0)
            {
                // The combo holds description strings, so the stored enum value is converted to
                // its description before it is selected.
                cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(_rss.MergeAvatarPosition);
            }

            if (cboEnumScale.Items.Count > 0)
            {
                cboEnumScale.SelectedItem = EnumDescription.GetDescription(_rss.MergeAvatarScale);
            }
        }

        /// <summary>
        /// Getting settings from the control and store in Source.
        /// </summary>
        private void GetPanel()
        {
            if (_rss == null)
            {
                return;
            }

            _rss.Name = txtName.Text;
            _rss.Url = txtUrl.Text;

            // Converts each decimal to int. The values stay within the control ranges, so a limit
            // read back is between 1 and 1000 and the interval between 60 and 3600.
            _rss.FeedLimit = (int)nudRssFeed.Value;
            _rss.ItemsLimit = (int)nudRssItems.Value;
            _rss.Interval = (int)nudInterval.Value;

            _rss.MergeAvatar = chkMergeImages.Checked;
            _rss.HideImage = chkHideImage.Checked;
            _rss.HideSender = chkHideSender.Checked;
            _rss.HideBody = chkHideBody.Checked;
            _rss.RDFMode = chkRDFMode.Checked;

            // Each description is mapped back to its enum value. When nothing is selected, the
            // source keeps its previous value.
            if (cboEnumAnchor.SelectedItem != null)
            {
                _rss.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), Convert.ToString(cboEnumAnchor.SelectedItem));
            }

            if (cboEnumScale.SelectedItem != null)
            {
                _rss.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(cboEnumScale.SelectedItem));
            }
        }
        #region Event Method

        /// <summary>
        /// Opening the open image dialog.
        /// </summary>
        /// <param name="sender">Sender object.</param>
        /// <param name="e">Event arguments.</param>
        private void cmdAvatar_Click(object sender, EventArgs e)
        {
            if (cmdAvatar == null)
            {
                return;
            }

            using (OpenFileDialog ofd = new OpenFileDialog())
            {
                // Each filter pairs a display name with a pattern list. The first entry combines
                // all the listed formats.
                ofd.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|" +
                            "Tga files (*.tga)|*.TGA|" +
                            "Flash Swf files (*.swf)|*.SWF|" +
                            "Bitmap files (*.bmp)|*.BMP|" +
                            "Jpeg files (*.jpg)|*.JPG;*.JPEG|" +
                            "Gif files (*.gif)|*.GIF|" +
                            "Png files (*.png)|*.PNG|" +
                            "Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|" +
                            "Ico files (*.ico)|*.ICO|" +
                            "Wmf files (*.wmf)|*.WMF|" +
                            "Emf files (*.emf)|*.EMF|" +
                            "Exif files (*.exif)|*.EXIF";

                ofd.FilterIndex = 0;
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    // A dialog that returns OK with an empty file name leaves the avatar
                    // unchanged.
                    if (string.IsNullOrEmpty(ofd.FileName))
                    {
                        return;
                    }

                    // The full-size image goes straight into the source, bypassing GetPanel, so it
                    // persists even if GetSource is never called. The button receives a separate
                    // 16 by 16 load of the same file.
                    if (_rss != null)
                    {
                        _rss.Avatar = PluginSingleton.GetAvatar(ofd.FileName);
                    }

                    cmdAvatar.Values.Image = PluginSingleton.GetAvatar(ofd.FileName, 16, 16);
                }
            }
        }

        /// <summary>
        /// Checking validation connection.
        /// </summary>
        /// <param name="sender">Sender object.</param>
        /// <param name="e">Event arguments.</param>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            // Test has already shown its message in the panel; a failure is also logged as an
            // error using this control's Name.
            if (!this.Test())
            {
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
            }
        }
        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMain = new KryptonPanel();
            this.chkRDFMode = new KryptonCheckBox();
            this.cboEnumScale = new KryptonComboBox();
            this.chkHideBody = new KryptonCheckBox();
            this.chkHideSender = new KryptonCheckBox();
            this.chkHideImage = new KryptonCheckBox();
            this.cboEnumAnchor = new KryptonComboBox();
            this.cmdAvatar = new KryptonButton();
            this.lblTitle = new KryptonLabel();
            this.lblResult = new KryptonLabel();
            this.lblAttention = new KryptonLabel();
            this.cmdTest = new KryptonButton();
            this.txtUrl = new KryptonTextBox();
            this.lblUrl = new KryptonLabel();
            this.nudRssFeed = new KryptonNumericUpDown();
            this.nudRssItems = new KryptonNumericUpDown();
            this.nudInterval = new KryptonNumericUpDown();
            this.lblInterval = new KryptonLabel();
            this.lblItems = new KryptonLabel();
            this.lblFeed = new KryptonLabel();
            this.txtName = new KryptonTextBox();
            this.lblName = new KryptonLabel();
            this.chkMergeImages = new KryptonCheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.chkRDFMode);
            this.pnlMain.Controls.Add(this.cboEnumScale);
            this.pnlMain.Controls.Add(this.chkHideBody);
            this.pnlMain.Controls.Add(this.chkHideSender);
            this.pnlMain.Controls.Add(this.chkHideImage);
            this.pnlMain.Controls.Add(this.cboEnumAnchor);
            this.pnlMain.Controls.Add(this.cmdAvatar);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.txtUrl);
            this.pnlMain.Controls.Add(this.lblUrl);
            this.pnlMain.Controls.Add(this.nudRssFeed);
            this.pnlMain.Controls.Add(this.nudRssItems);
            this.pnlMain.Controls.Add(this.nudInterval);
            this.pnlMain.Controls.Add(this.lblInterval);
            this.pnlMain.Controls.Add(this.lblItems);
            this.pnlMain.Controls.Add(this.lblFeed);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Controls.Add(this.chkMergeImages);
            this.pnlMain.Dock = DockStyle.Fill;
            this.pnlMain.Location = new Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = PaletteBackStyle.PanelAlternate;
            this.pnlMain.Size = new Size(550, 351);
            this.pnlMain.TabIndex = 0;
            // 
            // chkRDFMode
            // 
            this.chkRDFMode.LabelStyle = LabelStyle.TitlePanel;
            this.chkRDFMode.Location = new Point(13, 179);
            this.chkRDFMode.Name = "chkRDFMode";
            this.chkRDFMode.Size = new Size(61, 29);
            this.chkRDFMode.TabIndex = 64;
            this.chkRDFMode.Values.Text = "RDF";
            // 
            // cboEnumScale
            // 
            this.cboEnumScale.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.cboEnumScale.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboEnumScale.DropDownWidth = 154;
            this.cboEnumScale.Location = new Point(489, 249);
            this.cboEnumScale.Name = "cboEnumScale";
            this.cboEnumScale.Size = new Size(47, 21);
            this.cboEnumScale.TabIndex = 63;
            // 
            // chkHideBody
            // 
            this.chkHideBody.LabelStyle = LabelStyle.TitlePanel;
            this.chkHideBody.Location = new Point(343, 211);
            this.chkHideBody.Name = "chkHideBody";
            this.chkHideBody.Size = new Size(116, 29);
            this.chkHideBody.TabIndex = 50;
            this.chkHideBody.Values.Text = "Hide body";
            // 
            // chkHideSender
            // 
            this.chkHideSender.LabelStyle = LabelStyle.TitlePanel;
            this.chkHideSender.Location = new Point(172, 211);
            this.chkHideSender.Name = "chkHideSender";
            this.chkHideSender.Size = new Size(130, 29);
            this.chkHideSender.TabIndex = 49;
            this.chkHideSender.Values.Text = "Hide sender";
            // 
            // chkHideImage
            // 
            this.chkHideImage.LabelStyle = LabelStyle.TitlePanel;
            this.chkHideImage.Location = new Point(13, 211);
            this.chkHideImage.Name = "chkHideImage";
            this.chkHideImage.Size = new Size(125, 29);
            this.chkHideImage.TabIndex = 48;
            this.chkHideImage.Values.Text = "Hide image";
            // 
            // cboEnumAnchor
            // 
            this.cboEnumAnchor.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboEnumAnchor.DropDownWidth = 154;
            this.cboEnumAnchor.Location = new Point(343, 249);
            this.cboEnumAnchor.Name = "cboEnumAnchor";
            this.cboEnumAnchor.Size = new Size(143, 21);
            this.cboEnumAnchor.TabIndex = 41;
            // 
            // cmdAvatar
            // 
            this.cmdAvatar.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.cmdAvatar.Location = new Point(511, 39);
            this.cmdAvatar.Name = "cmdAvatar";
            this.cmdAvatar.Size = new Size(25, 25);
            this.cmdAvatar.TabIndex = 31;
            this.cmdAvatar.Values.Text = "";
            this.cmdAvatar.Click += new EventHandler(this.cmdAvatar_Click);
            // 
            // lblTitle
            // 
            this.lblTitle.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.lblTitle.AutoSize = false;
            this.lblTitle.LabelStyle = LabelStyle.TitlePanel;
            this.lblTitle.Location = new Point(3, 3);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new Size(544, 29);
            this.lblTitle.StateCommon.Image.ImageH = PaletteRelativeAlign.Center;
            this.lblTitle.StateCommon.ShortText.TextH = PaletteRelativeAlign.Center;
            this.lblTitle.TabIndex = 29;
            this.lblTitle.Values.Text = "";
            // 
            // lblResult
            // 
            this.lblResult.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = LabelStyle.TitlePanel;
            this.lblResult.Location = new Point(3, 321);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new Size(544, 29);
            this.lblResult.StateCommon.ShortText.TextH = PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 28;
            this.lblResult.Values.Text = "";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = LabelStyle.BoldPanel;
            this.lblAttention.Location = new Point(13, 273);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new Size(160, 20);
            this.lblAttention.TabIndex = 23;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = AnchorStyles.Bottom;
            this.cmdTest.Location = new Point(215, 294);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 22;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new EventHandler(this.cmdTest_Click);
            // 
            // txtUrl
            // 
            this.txtUrl.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtUrl.Location = new Point(172, 69);
            this.txtUrl.Name = "txtUrl";
            this.txtUrl.Size = new Size(364, 20);
            this.txtUrl.TabIndex = 1;
            // 
            // lblUrl
            // 
            this.lblUrl.LabelStyle = LabelStyle.TitlePanel;
            this.lblUrl.Location = new Point(13, 66);
            this.lblUrl.Name = "lblUrl";
            this.lblUrl.Size = new Size(51, 29);
            this.lblUrl.TabIndex = 13;
            this.lblUrl.Values.ExtraText = "*";
            this.lblUrl.Values.Text = "Url";
            // 
            // nudRssFeed
            // 
            this.nudRssFeed.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.nudRssFeed.Increment = new decimal(new int[] { 10, 0, 0, 0 });
            this.nudRssFeed.Location = new Point(172, 97);
            this.nudRssFeed.Maximum = new decimal(new int[] { 1000, 0, 0, 0 });
            this.nudRssFeed.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudRssFeed.Name = "nudRssFeed";
            this.nudRssFeed.Size = new Size(364, 22);
            this.nudRssFeed.TabIndex = 2;
            this.nudRssFeed.Value = new decimal(new int[] { 100, 0, 0, 0 });
            // 
            // nudRssItems
            // 
            this.nudRssItems.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.nudRssItems.Increment = new decimal(new int[] { 10, 0, 0, 0 });
            this.nudRssItems.Location = new Point(172, 126);
            this.nudRssItems.Maximum = new decimal(new int[] { 1000, 0, 0, 0 });
            this.nudRssItems.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
            this.nudRssItems.Name = "nudRssItems";
            this.nudRssItems.Size = new Size(364, 22);
            this.nudRssItems.TabIndex = 3;
            this.nudRssItems.Value = new decimal(new int[] { 100, 0, 0, 0 });
            // 
            // nudInterval
            // 
            this.nudInterval.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.nudInterval.Increment = new decimal(new int[] { 100, 0, 0, 0 });
            this.nudInterval.Location = new Point(172, 155);
            this.nudInterval.Maximum = new decimal(new int[] { 3600, 0, 0, 0 });
            this.nudInterval.Minimum = new decimal(new int[] { 60, 0, 0, 0 });
            this.nudInterval.Name = "nudInterval";
            this.nudInterval.Size = new Size(364, 22);
            this.nudInterval.TabIndex = 4;
            this.nudInterval.Value = new decimal(new int[] { 60, 0, 0, 0 });
            // 
            // lblInterval
            // 
            this.lblInterval.LabelStyle = LabelStyle.TitlePanel;
            this.lblInterval.Location = new Point(13, 150);
            this.lblInterval.Name = "lblInterval";
            this.lblInterval.Size = new Size(153, 29);
            this.lblInterval.TabIndex = 6;
            this.lblInterval.Values.Text = "Refresh seconds";
            // 
            // lblItems
            // 
            this.lblItems.LabelStyle = LabelStyle.TitlePanel;
            this.lblItems.Location = new Point(13, 122);
            this.lblItems.Name = "lblItems";
            this.lblItems.Size = new Size(103, 29);
            this.lblItems.TabIndex = 4;
            this.lblItems.Values.Text = "Max items";
            // 
            // lblFeed
            // 
            this.lblFeed.LabelStyle = LabelStyle.TitlePanel;
            this.lblFeed.Location = new Point(13, 94);
            this.lblFeed.Name = "lblFeed";
            this.lblFeed.Size = new Size(102, 29);
            this.lblFeed.TabIndex = 2;
            this.lblFeed.Values.Text = "Max feeds";
            // 
            // txtName
            // 
            this.txtName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtName.Location = new Point(172, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new Size(333, 20);
            this.txtName.TabIndex = 0;
            // 
            // lblName
            // 
            this.lblName.LabelStyle = LabelStyle.TitlePanel;
            this.lblName.Location = new Point(13, 38);
            this.lblName.Name = "lblName";
            this.lblName.Size = new Size(140, 29);
            this.lblName.TabIndex = 0;
            this.lblName.Values.ExtraText = "*";
            this.lblName.Values.Text = "Source Name";
            // 
            // chkMergeImages
            // 
            this.chkMergeImages.LabelStyle = LabelStyle.TitlePanel;
            this.chkMergeImages.Location = new Point(13, 243);
            this.chkMergeImages.Name = "chkMergeImages";
            this.chkMergeImages.Size = new Size(324, 29);
            this.chkMergeImages.TabIndex = 40;
            this.chkMergeImages.Values.Text = "Merge avatar with message image";
            // 
            // RssPanel
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "RssPanel";
            this.Size = new Size(550, 351);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).EndInit();
            this.ResumeLayout(false);
        }
        #endregion
    }
}

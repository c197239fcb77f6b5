/*
 * Edits the settings of a DJPro output target inside a WinForms panel. SetTarget takes an ITarget,
 * keeps it only if it is a DJPro, and copies its fields into the controls through SetPanel.
 * GetTarget runs GetPanel to write the controls back into that same object before returning it.
 * Test checks that a name and a folder are given and that the folder is writable, and it moves
 * itself onto the UI thread when called from another thread. The constructor registers each label
 * text with the Translator and fills the encoding list with the system's encodings.
 */
using TelneRel;
using TelneRel.Logger;
using DJProLibrary.Databases.Structures;
using SocialHubLibrary;
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Security;
using System.Security.Permissions;
using System.Text;
using System.Windows.Forms;

namespace SHDJPro
{
    public class DJProPanel : UserControl, ITargetPanel
    {
        /// <summary>
        /// The target being edited, or null when SetTarget was given something other than a DJPro.
        /// While it is null, SetPanel and GetPanel do nothing and Test stops at its first check.
        /// </summary>
        private DJPro dj;

        /// <summary>
        /// InitializeComponent has to run first, because FillEncoding and the translation setters
        /// write to controls that it creates.
        /// </summary>
        public DJProPanel()
        {
            InitializeComponent();

            InitializeLanguage();

            FillEncoding();
        }

        private void InitializeLanguage()
        {
            // Each Push pairs an English key with a setter below. The setter passes the key
            // through Translator.T and writes the result to one control.
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateTargetDir), "Folder");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateName), "Target Name");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateEncoding), "Encoding");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateMaxProcesses), "Max processes");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateTable), "Table");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateRadio), "Radio");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateNotConvert), "do not convert");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateAsVT), "import as VT");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateLTC), "LTC");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateUTC), "UTC");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateHidden), "hidden process");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateAttention), "* parameters are obligatory");
            Translator.Instance.Push(new Translator.TranslateOperation<string>(TranslateTest), "Test");
        }

        public void SetTarget(ITarget target)
        {
            // A target of any other type sets dj to null, so the controls keep their old values
            // and a later GetTarget returns null.
            dj = target as DJPro;

            if (dj == null) return;

            SetPanel();
        }

        public ITarget GetTarget()
        {
            // The controls are written into dj first, so the caller gets the edited values on the
            // same object that SetTarget received.
            GetPanel();
            return dj;
        }

        #region User events

        public bool Test()
        {
            // Invoke blocks until Test has run again on the UI thread. Any exception from the
            // call, such as a control with no handle yet, is reported as false.
            if (this.InvokeRequired)
            {
                try
                {
                    return (bool)this.Invoke(new TestCallback(this.Test));
                }
                catch 
                {
                    return false;
                }
            }
            else
            {
                // Cleared first so that a message from an earlier run does not stay visible.
                this.lblResult.Text = string.Empty;

                bool Return = false;

                // The checks run in order (target, name, folder), and only the first failure is
                // shown. Only an empty string fails, so a name or folder made only of spaces
                // passes here.
                if (dj == null)
                {
                    this.lblResult.Text = Translator.Instance.T("The output target is null or empty.");
                    return Return;
                }
                else if (string.IsNullOrEmpty(this.txtName.Text))
                {
                    this.txtName.Focus();
                    this.lblResult.Text = Translator.Instance.T("The output target name is required.");
                    return Return;
                }
                else if (string.IsNullOrEmpty(this.txtTargetDir.Text))
                {
                    this.txtTargetDir.Focus();
                    this.lblResult.Text = Translator.Instance.T("The folder is required.");
                    return Return;
                }
                else
                {
                    try
                    {
                        // An invalid path makes this constructor throw, and the catch below
                        // returns false.
                        DirectoryInfo targetDir = new DirectoryInfo(this.txtTargetDir.Text);
                        Return = targetDir.Exists;

                        if (!Return)
                        {
                            this.txtTargetDir.Focus();
                            this.lblResult.Text = Translator.Instance.T("The folder doesn't exist.");
                            return Return;
                        }

                        // The set holds a single permission: write access to the folder's full
                        // path. It is used below as the subset to compare.
                        PermissionSet sourceSet = new PermissionSet(PermissionState.None);
                        FileIOPermission targetRead = new FileIOPermission(FileIOPermissionAccess.Write, targetDir.FullName);
                        sourceSet.AddPermission(targetRead);

                        // Passes only when the current AppDomain's permission set covers write
                        // access to this folder and a temporary file can be created in it.
                        if (sourceSet.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet) && PluginSingleton.CanWriteToFolder(targetDir.FullName))
                        {
                            Return = true;
                            this.lblResult.Text = Translator.Instance.T("Test connection successfully.");
                        }
                        else
                        {
                            Return = false;
                            this.lblResult.Text = Translator.Instance.T("The folder is not writable.");
                        }

                        targetRead = null;
                        sourceSet = null;
                        targetDir = null;
                    }
                    catch
                    {
                        // Any exception gives false, and lblResult keeps what was last written to
                        // it. That is blank if the exception came before any message was set.
                        Return = false;
                    }

                    return Return;
                }
            }
        }

        /// <summary>
        /// Lists every encoding that Encoding.GetEncodings reports, displayed by DisplayName. Code
        /// page 1252 is preselected when present; if it is absent, nothing is selected.
        /// </summary>
        private void FillEncoding()
        {
            this.cboEncoding.Items.Clear();
            this.cboEncoding.Items.AddRange(Encoding.GetEncodings());
            this.cboEncoding.DisplayMember = "DisplayName";

            foreach (EncodingInfo info in this.cboEncoding.Items)
            {
                if (info == null) continue;

                if (info.CodePage != 1252) continue;

                this.cboEncoding.SelectedItem = info;
                break;
            }
        }

        #endregion

        #region Popolamento interfaccia

        /// <summary>
        /// Copies every field of the current target into its control. GetPanel does the reverse for
        /// the same fields.
        /// </summary>
        private void SetPanel()
        {
            if (dj == null) return;

            this.lblTitle.Text = this.dj.GetKey();
            this.lblTitle.Values.Image = dj.Avatar;
            this.txtName.Text = this.dj.Name;
            this.txtTargetDir.Text = this.dj.TargetDir;

            // Finds the target's code page among the system encodings. If none matches, the
            // earlier selection stays, which is 1252 from FillEncoding or the previous target's
            // encoding.
            EncodingInfo[] encodings = Encoding.GetEncodings();

            if (encodings != null)
            {
                foreach (EncodingInfo info in encodings)
                {
                    if (info == null) continue;
                    if (info.CodePage != this.dj.CodePageEnconding) continue;

                    this.cboEncoding.SelectedItem = info;
                    break;
                }
            }

            encodings = null;

            this.txtTargetDirRadio.Text = this.dj.RadioPath;
            // The table list is built from the target's RadioPath and Table. GetPanel later reads
            // the chosen item as a Categori.
            DJPro.FillDJProTables(this.cmbTable.ComboBox, this.dj.RadioPath, this.dj.Table);
            // NumericUpDown.Value throws ArgumentOutOfRangeException outside Minimum to Maximum.
            // The designer leaves the default range of 0 to 100, so a MaxProcesses of 150 would
            // throw here.
            this.nudMaxProcesses.Value = this.dj.MaxProcesses;

            chkMsgMedia.Checked = dj.MediaEnabled;
            // Set directly because CheckedChanged does not fire when the value is already the one
            // being assigned.
            this.grpMsgMedia.Enabled = chkMsgMedia.Checked;
            this.chkAsVT.Checked = this.dj.AsVT;
            // Both buttons are set explicitly, so exactly one of them is checked whatever the
            // designer default was.
            this.radUTC.Checked = !this.dj.IsLTC;
            this.radLTC.Checked = this.dj.IsLTC;
            this.chkNotConvert.Checked = this.dj.NotConvert;
            this.chkHidden.Checked = this.dj.Hidden;
        }

        /// <summary>
        /// The encoding and the table are overwritten only when a selection exists. Otherwise the
        /// target keeps its previous values.
        /// </summary>
        private void GetPanel()
        {
            if (dj == null) return;

            this.dj.Name = this.txtName.Text;
            this.dj.TargetDir = this.txtTargetDir.Text;

            if (this.cboEncoding.SelectedItem != null)
                this.dj.CodePageEnconding = ((EncodingInfo)this.cboEncoding.SelectedItem).CodePage;

            this.dj.RadioPath = txtTargetDirRadio.Text;

            if (this.cmbTable.SelectedItem != null)
                this.dj.Table = ((Categori)this.cmbTable.SelectedItem).Table;

            // The decimal is cast to int, which drops any fraction. With the default DecimalPlaces
            // of 0 the value is already whole.
            this.dj.MaxProcesses = (int)this.nudMaxProcesses.Value;

            this.dj.MediaEnabled = chkMsgMedia.Checked;
            this.dj.AsVT = this.chkAsVT.Checked;
            // Only radLTC is read, and the UTC choice is stored as IsLTC = false.
            this.dj.IsLTC = this.radLTC.Checked;
            this.dj.NotConvert = this.chkNotConvert.Checked;
            this.dj.Hidden = this.chkHidden.Checked;
        }

        #endregion

        #region Eventi Grafici

        /// <summary>
        /// The dialog opens at the current text. Cancel leaves the text unchanged.
        /// </summary>
        private void cmdTargetDir_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog fd = new FolderBrowserDialog())
            {
                fd.SelectedPath = this.txtTargetDir.Text;
                if (fd.ShowDialog() == DialogResult.OK)
                    this.txtTargetDir.Text = fd.SelectedPath;
            }
        }

        private void cmdRadioDir_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog fd = new FolderBrowserDialog())
            {
                fd.SelectedPath = this.txtTargetDirRadio.Text;
                if (fd.ShowDialog() == DialogResult.OK)
                    this.txtTargetDirRadio.Text = fd.SelectedPath;
            }
        }

        /// <summary>
        /// A failed test is also written to the log as an ERROR that carries the control's Name.
        /// </summary>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            if(!Test())
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
        }

        private void chkMsgMedia_CheckedChanged(object sender, EventArgs e)
        {
            // Media settings can be edited only while the media checkbox is ticked. SetPanel
            // applies the same rule when it loads a target.
            grpMsgMedia.Enabled = chkMsgMedia.Checked;
        }

        #endregion

        #region Eventi di delega

        /// <summary>
        /// Lets Test pass itself to Invoke when it is called off the UI thread.
        /// </summary>
        private delegate bool TestCallback();

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the controls and suspends layout while their properties are set, then resumes
        /// it. UTC starts checked. nudMaxProcesses keeps its default range, and chkMsgMedia is
        /// placed over the media group's heading.
        /// </summary>
        private void InitializeComponent()
        {
            pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
            lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            grpMsgText = new ComponentFactory.Krypton.Toolkit.KryptonGroupBox();
            radLTC = new ComponentFactory.Krypton.Toolkit.KryptonRadioButton();
            radUTC = new ComponentFactory.Krypton.Toolkit.KryptonRadioButton();
            lblEncoding = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            lblTargetDir = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            txtTargetDir = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            cmdTargetDir = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
            cboEncoding = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
            txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            chkMsgMedia = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            grpMsgMedia = new ComponentFactory.Krypton.Toolkit.KryptonGroupBox();
            lblTable = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            lblRadio = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            txtTargetDirRadio = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
            cmdRadioDir = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
            cmbTable = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
            nudMaxProcesses = new NumericUpDown();
            lblMaxProcesses = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            chkAsVT = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            chkNotConvert = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            chkHidden = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
            lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
            ((ISupportInitialize)pnlMain).BeginInit();
            pnlMain.SuspendLayout();
            ((ISupportInitialize)grpMsgText).BeginInit();
            ((ISupportInitialize)grpMsgText.Panel).BeginInit();
            grpMsgText.Panel.SuspendLayout();
            grpMsgText.SuspendLayout();
            ((ISupportInitialize)cboEncoding).BeginInit();
            ((ISupportInitialize)grpMsgMedia).BeginInit();
            ((ISupportInitialize)grpMsgMedia.Panel).BeginInit();
            grpMsgMedia.Panel.SuspendLayout();
            grpMsgMedia.SuspendLayout();
            ((ISupportInitialize)cmbTable).BeginInit();
            ((ISupportInitialize)nudMaxProcesses).BeginInit();
            SuspendLayout();
            // 
            // pnlMain
            // 
            pnlMain.Controls.Add(lblName);
            pnlMain.Controls.Add(grpMsgText);
            pnlMain.Controls.Add(lblTitle);
            pnlMain.Controls.Add(lblResult);
            pnlMain.Controls.Add(cmdTest);
            pnlMain.Controls.Add(txtName);
            pnlMain.Controls.Add(chkMsgMedia);
            pnlMain.Controls.Add(grpMsgMedia);
            pnlMain.Controls.Add(lblAttention);
            pnlMain.Dock = DockStyle.Fill;
            pnlMain.Location = new Point(0, 0);
            pnlMain.Name = "pnlMain";
            pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelClient;
            pnlMain.Size = new Size(446, 391);
            pnlMain.TabIndex = 0;
            // 
            // lblName
            // 
            lblName.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            lblName.Location = new Point(13, 38);
            lblName.Name = "lblName";
            lblName.Size = new Size(138, 29);
            lblName.TabIndex = 0;
            lblName.Values.ExtraText = "*";
            lblName.Values.Text = "Target Name";
            // 
            // grpMsgText
            // 
            grpMsgText.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            grpMsgText.Location = new Point(13, 61);
            grpMsgText.Name = "grpMsgText";
            // 
            // grpMsgText.Panel
            // 
            grpMsgText.Panel.Controls.Add(radLTC);
            grpMsgText.Panel.Controls.Add(radUTC);
            grpMsgText.Panel.Controls.Add(lblEncoding);
            grpMsgText.Panel.Controls.Add(lblTargetDir);
            grpMsgText.Panel.Controls.Add(txtTargetDir);
            grpMsgText.Panel.Controls.Add(cboEncoding);
            grpMsgText.Size = new Size(419, 107);
            grpMsgText.TabIndex = 32;
            grpMsgText.Values.Heading = "Text";
            // 
            // radLTC
            // 
            radLTC.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            radLTC.Location = new Point(208, 56);
            radLTC.Name = "radLTC";
            radLTC.Size = new Size(56, 29);
            radLTC.TabIndex = 13;
            radLTC.Values.Text = "LTC";
            // 
            // radUTC
            // 
            radUTC.Checked = true;
            radUTC.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            radUTC.Location = new Point(142, 56);
            radUTC.Name = "radUTC";
            radUTC.Size = new Size(60, 29);
            radUTC.TabIndex = 12;
            radUTC.Values.Text = "UTC";
            // 
            // lblEncoding
            // 
            lblEncoding.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            lblEncoding.Location = new Point(3, 29);
            lblEncoding.Name = "lblEncoding";
            lblEncoding.Size = new Size(93, 29);
            lblEncoding.TabIndex = 10;
            lblEncoding.Values.Text = "Encoding";
            // 
            // lblTargetDir
            // 
            lblTargetDir.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            lblTargetDir.Location = new Point(3, 5);
            lblTargetDir.Name = "lblTargetDir";
            lblTargetDir.Size = new Size(80, 29);
            lblTargetDir.TabIndex = 2;
            lblTargetDir.Values.ExtraText = "*";
            lblTargetDir.Values.Text = "Folder";
            // 
            // txtTargetDir
            // 
            txtTargetDir.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtTargetDir.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecAny[] { cmdTargetDir });
            txtTargetDir.Location = new Point(142, 8);
            txtTargetDir.Name = "txtTargetDir";
            txtTargetDir.Size = new Size(265, 20);
            txtTargetDir.TabIndex = 1;
            // 
            // cmdTargetDir
            // 
            cmdTargetDir.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.LowProfile;
            cmdTargetDir.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.CustomStandalone4;
            cmdTargetDir.UniqueName = "277B3F43E5854D14689022B46BBE9F88";
            cmdTargetDir.Click += cmdTargetDir_Click;
            // 
            // cboEncoding
            // 
            cboEncoding.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            cboEncoding.DropDownStyle = ComboBoxStyle.DropDownList;
            cboEncoding.DropDownWidth = 154;
            cboEncoding.Location = new Point(142, 35);
            cboEncoding.Name = "cboEncoding";
            cboEncoding.Size = new Size(265, 21);
            cboEncoding.TabIndex = 9;
            // 
            // lblTitle
            // 
            lblTitle.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            lblTitle.AutoSize = false;
            lblTitle.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            lblTitle.Location = new Point(3, 3);
            lblTitle.Name = "lblTitle";
            lblTitle.Size = new Size(440, 29);
            lblTitle.StateCommon.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            lblTitle.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            lblTitle.TabIndex = 29;
            lblTitle.Values.Text = "";
            // 
            // lblResult
            // 
            lblResult.Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            lblResult.AutoSize = false;
            lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            lblResult.Location = new Point(3, 359);
            lblResult.Name = "lblResult";
            lblResult.Size = new Size(440, 29);
            lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
            lblResult.TabIndex = 28;
            lblResult.Values.Text = "";
            // 
            // cmdTest
            // 
            cmdTest.Anchor = AnchorStyles.Bottom;
            cmdTest.Location = new Point(163, 330);
            cmdTest.Name = "cmdTest";
            cmdTest.Size = new Size(120, 25);
            cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
            cmdTest.TabIndex = 10;
            cmdTest.Values.Text = "TEST";
            cmdTest.Click += cmdTest_Click;
            // 
            // txtName
            // 
            txtName.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtName.Location = new Point(157, 41);
            txtName.Name = "txtName";
            txtName.Size = new Size(275, 20);
            txtName.TabIndex = 0;
            // 
            // chkMsgMedia
            // 
            chkMsgMedia.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            chkMsgMedia.Location = new Point(2, 168);
            chkMsgMedia.Name = "chkMsgMedia";
            chkMsgMedia.RightToLeft = RightToLeft.Yes;
            chkMsgMedia.Size = new Size(19, 13);
            chkMsgMedia.TabIndex = 36;
            chkMsgMedia.Values.Text = "";
            chkMsgMedia.CheckedChanged += chkMsgMedia_CheckedChanged;
            // 
            // grpMsgMedia
            // 
            grpMsgMedia.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            grpMsgMedia.Location = new Point(14, 164);
            grpMsgMedia.Name = "grpMsgMedia";
            // 
            // grpMsgMedia.Panel
            // 
            grpMsgMedia.Panel.Controls.Add(lblTable);
            grpMsgMedia.Panel.Controls.Add(lblRadio);
            grpMsgMedia.Panel.Controls.Add(txtTargetDirRadio);
            grpMsgMedia.Panel.Controls.Add(cmbTable);
            grpMsgMedia.Panel.Controls.Add(nudMaxProcesses);
            grpMsgMedia.Panel.Controls.Add(lblMaxProcesses);
            grpMsgMedia.Panel.Controls.Add(chkAsVT);
            grpMsgMedia.Panel.Controls.Add(chkNotConvert);
            grpMsgMedia.Panel.Controls.Add(chkHidden);
            grpMsgMedia.Size = new Size(419, 112);
            grpMsgMedia.TabIndex = 33;
            grpMsgMedia.Values.Heading = "Media";
            // 
            // lblTable
            // 
            lblTable.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            lblTable.Location = new Point(3, 28);
            lblTable.Name = "lblTable";
            lblTable.Size = new Size(60, 29);
            lblTable.TabIndex = 10;
            lblTable.Values.Text = "Table";
            // 
            // lblRadio
            // 
            lblRadio.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            lblRadio.Location = new Point(3, 3);
            lblRadio.Name = "lblRadio";
            lblRadio.Size = new Size(75, 29);
            lblRadio.TabIndex = 2;
            lblRadio.Values.ExtraText = "*";
            lblRadio.Values.Text = "Radio";
            // 
            // txtTargetDirRadio
            // 
            txtTargetDirRadio.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            txtTargetDirRadio.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecAny[] { cmdRadioDir });
            txtTargetDirRadio.Location = new Point(142, 8);
            txtTargetDirRadio.Name = "txtTargetDirRadio";
            txtTargetDirRadio.Size = new Size(265, 20);
            txtTargetDirRadio.TabIndex = 1;
            // 
            // cmdRadioDir
            // 
            cmdRadioDir.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.LowProfile;
            cmdRadioDir.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.CustomStandalone4;
            cmdRadioDir.UniqueName = "277B3F43E5854D14689022B46BBE9F86";
            cmdRadioDir.Click += cmdRadioDir_Click;
            // 
            // cmbTable
            // 
            cmbTable.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            cmbTable.DropDownStyle = ComboBoxStyle.DropDownList;
            cmbTable.DropDownWidth = 154;
            cmbTable.Location = new Point(142, 35);
            cmbTable.Name = "cmbTable";
            cmbTable.Size = new Size(105, 21);
            cmbTable.TabIndex = 9;
            // 
            // nudMaxProcesses
            // 
            nudMaxProcesses.Location = new Point(142, 62);
            nudMaxProcesses.Name = "nudMaxProcesses";
            nudMaxProcesses.Size = new Size(65, 20);
            nudMaxProcesses.TabIndex = 11;
            // 
            // lblMaxProcesses
            // 
            lblMaxProcesses.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            lblMaxProcesses.Location = new Point(3, 56);
            lblMaxProcesses.Name = "lblMaxProcesses";
            lblMaxProcesses.Size = new Size(139, 29);
            lblMaxProcesses.TabIndex = 10;
            lblMaxProcesses.Values.Text = "Max processes";
            // 
            // chkAsVT
            // 
            chkAsVT.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            chkAsVT.AutoSize = false;
            chkAsVT.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            chkAsVT.Location = new Point(253, 28);
            chkAsVT.Name = "chkAsVT";
            chkAsVT.Size = new Size(159, 31);
            chkAsVT.TabIndex = 37;
            chkAsVT.Values.Text = "import as VT";
            // 
            // chkNotConvert
            // 
            chkNotConvert.AutoSize = false;
            chkNotConvert.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            chkNotConvert.Location = new Point(378, 56);
            chkNotConvert.Name = "chkNotConvert";
            chkNotConvert.Size = new Size(159, 31);
            chkNotConvert.TabIndex = 38;
            chkNotConvert.Values.Text = "do not convert";
            // 
            // chkHidden
            // 
            chkHidden.AutoSize = false;
            chkHidden.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
            chkHidden.Location = new Point(213, 56);
            chkHidden.Name = "chkHidden";
            chkHidden.Size = new Size(159, 31);
            chkHidden.TabIndex = 39;
            chkHidden.Values.Text = "hidden process";
            // 
            // lblAttention
            // 
            lblAttention.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.ItalicControl;
            lblAttention.Location = new Point(13, 309);
            lblAttention.Name = "lblAttention";
            lblAttention.Size = new Size(160, 20);
            lblAttention.TabIndex = 11;
            lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // DJProPanel
            // 
            AutoScaleMode = AutoScaleMode.None;
            Controls.Add(pnlMain);
            Name = "DJProPanel";
            Size = new Size(446, 391);
            ((ISupportInitialize)pnlMain).EndInit();
            pnlMain.ResumeLayout(false);
            pnlMain.PerformLayout();
            ((ISupportInitialize)grpMsgText.Panel).EndInit();
            grpMsgText.Panel.ResumeLayout(false);
            grpMsgText.Panel.PerformLayout();
            ((ISupportInitialize)grpMsgText).EndInit();
            grpMsgText.ResumeLayout(false);
            ((ISupportInitialize)cboEncoding).EndInit();
            ((ISupportInitialize)grpMsgMedia.Panel).EndInit();
            grpMsgMedia.Panel.ResumeLayout(false);
            grpMsgMedia.Panel.PerformLayout();
            ((ISupportInitialize)grpMsgMedia).EndInit();
            grpMsgMedia.ResumeLayout(false);
            ((ISupportInitialize)cmbTable).EndInit();
            ((ISupportInitialize)nudMaxProcesses).EndInit();
            ResumeLayout(false);
        }
        /// <summary>
        /// Controls created by InitializeComponent. Each input maps to one DJPro property in
        /// SetPanel and GetPanel.
        /// </summary>
        private ComponentFactory.Krypton.Toolkit.KryptonPanel pnlMain;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtTargetDir;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTargetDir;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtName;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblName;
        private ComponentFactory.Krypton.Toolkit.ButtonSpecAny cmdTargetDir;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cboEncoding;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblEncoding;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblAttention;
        private ComponentFactory.Krypton.Toolkit.KryptonButton cmdTest;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblResult;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTitle;
        private ComponentFactory.Krypton.Toolkit.KryptonGroupBox grpMsgText;
        private ComponentFactory.Krypton.Toolkit.KryptonGroupBox grpMsgMedia;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblTable;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblRadio;
        private ComponentFactory.Krypton.Toolkit.KryptonTextBox txtTargetDirRadio;
        private ComponentFactory.Krypton.Toolkit.ButtonSpecAny cmdRadioDir;
        private ComponentFactory.Krypton.Toolkit.KryptonComboBox cmbTable;
        private NumericUpDown nudMaxProcesses;
        private ComponentFactory.Krypton.Toolkit.KryptonLabel lblMaxProcesses;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkMsgMedia;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkAsVT;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkNotConvert;
        private ComponentFactory.Krypton.Toolkit.KryptonRadioButton radLTC;
        private ComponentFactory.Krypton.Toolkit.KryptonRadioButton radUTC;
        private ComponentFactory.Krypton.Toolkit.KryptonCheckBox chkHidden;

        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// The translation setters registered in InitializeLanguage. Each one writes the translated
        /// key to a single control's Values.Text.
        /// </summary>
        private void TranslateTargetDir(string x) => this.lblTargetDir.Values.Text = Translator.Instance.T(x);

        private void TranslateName(string x) => this.lblName.Values.Text = Translator.Instance.T(x);

        private void TranslateEncoding(string x) => this.lblEncoding.Values.Text = Translator.Instance.T(x);

        private void TranslateMaxProcesses(string x) => this.lblMaxProcesses.Values.Text = Translator.Instance.T(x);

        private void TranslateTable(string x) => this.lblTable.Values.Text = Translator.Instance.T(x);

        private void TranslateRadio(string x) => this.lblRadio.Values.Text = Translator.Instance.T(x);

        private void TranslateNotConvert(string x) => this.chkNotConvert.Values.Text = Translator.Instance.T(x);

        private void TranslateAsVT(string x) => this.chkAsVT.Values.Text = Translator.Instance.T(x);

        private void TranslateLTC(string x) => this.radLTC.Values.Text = Translator.Instance.T(x);

        private void TranslateUTC(string x) => this.radUTC.Values.Text = Translator.Instance.T(x);

        private void TranslateHidden(string x) => this.chkHidden.Values.Text = Translator.Instance.T(x);

        private void TranslateAttention(string x) => this.lblAttention.Values.Text = Translator.Instance.T(x);

        /// <summary>
        /// The Test button's caption is set through Text rather than Values.Text.
        /// </summary>
        private void TranslateTest(string x) => this.cmdTest.Text = Translator.Instance.T(x);
    }
}

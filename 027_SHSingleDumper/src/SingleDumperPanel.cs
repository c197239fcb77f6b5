using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;

namespace SHSingleDumper
{
    /// <summary>
    /// The graphic panel connected to the targetted object.
    /// </summary>
    public partial class SingleDumperPanel : UserControl, ITargetPanel
    {
        #region Private Member

        /// <summary>
        /// The targetted object.
        /// </summary>
        private SingleDumper dump;

        #endregion

        #region Delegates

        /// <summary>
        /// Lets Test hand itself to Invoke and get its bool result back when it is called off the
        /// UI thread.
        /// </summary>
        private delegate bool TestCallback();

        #endregion

        #region Constructor & Destructor

        /// <summary>
        /// The constructor.
        /// </summary>
        public SingleDumperPanel()
        {
            // Must run first: the language setters and the encoding fill below use controls
            // created here.
            InitializeComponent();

            // Initialize the language
            InitializeLanguage();

            // Fill the encoding list
            FillEncoding();
        }

        #endregion

        #region Private method(s)

        /// <summary>
        /// Initialize the language of the components of the panel.
        /// </summary>
        private void InitializeLanguage()
        {
            // Each entry pairs a setter with its untranslated text; the setter passes that text
            // through T before assigning it to the control.
            Translator.Instance.Push(delegate(string x) { lblFileExtension.Values.Text = Translator.Instance.T(x); }, "Extension");
            Translator.Instance.Push(delegate(string x) { lblTargetDir.Values.Text = Translator.Instance.T(x); }, "Folder");
            Translator.Instance.Push(delegate(string x) { lblName.Values.Text = Translator.Instance.T(x); }, "Target Name");
            Translator.Instance.Push(delegate(string x) { lblEncoding.Values.Text = Translator.Instance.T(x); }, "Encoding");
            Translator.Instance.Push(delegate(string x) { chkCGFormat.Text = Translator.Instance.T(x); }, "CG format");
            Translator.Instance.Push(delegate(string x) { lblAttention.Values.Text = Translator.Instance.T(x); }, "* parameters are obligatory");
            Translator.Instance.Push(delegate(string x) { chkDumpImage.Text = Translator.Instance.T(x); }, "Dump image");
            Translator.Instance.Push(delegate(string x) { chkDumpSender.Text = Translator.Instance.T(x); }, "Add sender to the message");
            Translator.Instance.Push(delegate(string x) { cmdTest.Text = Translator.Instance.T(x); }, "Test");
        }

        #endregion

        #region ITargetPanel Members

        /// <summary>
        /// Sets an object to associate to the panel.
        /// </summary>
        /// <param name="target">An object to associate to the panel.</param>
        public void SetTarget(ITarget target)
        {
            // Any other ITarget type gives null here, so the fields are not filled and GetTarget
            // later returns null.
            dump = target as SingleDumper;
            if (dump == null) return;

            // Copies the object's values into the controls; GetPanel does the reverse.
            SetPanel();
        }

        /// <summary>
        /// Gets an object associated to the panel.
        /// </summary>
        /// <returns>An object associated to the panel.</returns>
        public ITarget GetTarget()
        {
            // Writes the controls back into the object first, so the caller gets the edited
            // values, not the ones set by SetTarget.
            GetPanel();
            
            return dump;
        }

        /// <summary>
        /// To test datas entered in the panel.
        /// </summary>
        /// <returns>True if all datas entered in the panel into the associated object is ok, false otherwise.</returns>
        public bool Test()
        {
            // Called from another thread, the test runs again on the UI thread. Any exception from
            // Invoke, such as a control with no handle yet, counts as a failed test.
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
                // Initialize the result
                this.lblResult.Text = string.Empty;
                // Starts false so that every early return below reports failure.
                bool checking = false;

                // check if the target is not null
                if (dump == null)
                {
                    // Display the result
                    this.lblResult.Text = Translator.Instance.T("The output target is null or empty.");
                    return checking;
                }
                // check if the mandatory parameters are correctly set
                else if (string.IsNullOrEmpty(this.txtName.Text))
                {
                    // The required fields are checked in this order: name, then extension, then
                    // folder. Only the first empty one is reported, and it gets the focus.
                    this.txtName.Focus();

                    // Display the result
                    this.lblResult.Text = Translator.Instance.T("The output target name is required.");
                    return checking;
                }
                else if (string.IsNullOrEmpty(this.txtFileExtension.Text))
                {
                    this.txtFileExtension.Focus();

                    // Display the result
                    this.lblResult.Text = Translator.Instance.T("The file extension is required.");
                    return checking;
                }
                else if (string.IsNullOrEmpty(this.txtTargetDir.Text))
                {
                    this.txtTargetDir.Focus();

                    // Display the result
                    this.lblResult.Text = Translator.Instance.T("The folder is required.");
                    return checking;
                }
                else
                {
                    try
                    {
                        // An invalid path throws here. The catch below then returns false and
                        // leaves the result label empty.
                        DirectoryInfo dir = new DirectoryInfo(this.txtTargetDir.Text);
                        checking = dir.Exists;
                        if (!checking)
                        {
                            this.txtTargetDir.Focus();

                            // Display the result
                            this.lblResult.Text = Translator.Instance.T("The folder doesn't exist.");
                            return checking;
                        }

                        // The test asks whether write access to its full path is within the
                        // permissions granted to the current application domain, and creates a
                        // temporary file there.
                        System.Security.PermissionSet pSet = new System.Security.PermissionSet(System.Security.Permissions.PermissionState.None);
                        System.Security.Permissions.FileIOPermission fPerm = new System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Write, dir.FullName);

                        pSet.AddPermission(fPerm);

                        if (pSet.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet) && PluginSingleton.CanWriteToFolder(dir.FullName))
                        {
                            checking = true;

                            // Display the result
                            this.lblResult.Text = Translator.Instance.T("Test connection successfully.");
                        }
                        else
                        {
                            checking = false;

                            // Display the result
                            this.lblResult.Text = Translator.Instance.T("The folder is not writable.");
                        }

                        fPerm = null;
                        pSet = null;
                        dir = null;
                    }
                    catch
                    {
                        // Any exception counts as failure, with no message shown.
                        checking = false;
                    }

                    return checking;
                }
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Fill the encoding list.
        /// </summary>
        private void FillEncoding()
        {
            // Items are EncodingInfo objects, and the list shows their DisplayName. Clearing first
            // keeps a second call from adding duplicates.
            cboEncoding.Items.Clear();
            cboEncoding.Items.AddRange(Encoding.GetEncodings());
            cboEncoding.DisplayMember = "DisplayName";

            foreach (EncodingInfo info in cboEncoding.Items)
            {
                if (info == null) continue;

                // Preselects code page 1252, the same default SingleDumper uses. If it is not
                // listed, nothing is selected.
                if (info.CodePage != 1252) continue;

                cboEncoding.SelectedItem = info;
                break;
            }
        }

        /// <summary>
        /// Set the panel information with information from the associated object.
        /// </summary>
        private void SetPanel()
        {
            if (dump == null) return;

            // set the key
            lblTitle.Text = dump.GetKey();

            // set the avatar
            lblTitle.Values.Image = dump.Avatar;

            // set the name
            this.txtName.Text = dump.Name;

            // set the target directory
            this.txtTargetDir.Text = dump.TargetDir;

            // set the file extension
            this.txtFileExtension.Text = dump.FileExtension;

            // set the dump image boolean
            this.chkDumpImage.Checked = dump.DumpImage;

            // set the dump sender boolean
            this.chkDumpSender.Checked = dump.DumpSender;

            // set the CG format boolean
            this.chkCGFormat.Checked = dump.CGFormat;

            // set the encoding
            EncodingInfo[] infos = Encoding.GetEncodings();
            // Selects the stored code page. If none matches, the selection made by FillEncoding
            // stays.
            if (infos != null)
            {
                foreach (EncodingInfo info in infos)
                {
                    if (info == null) continue;

                    if (info.CodePage != dump.CodePageEnconding) continue;

                    this.cboEncoding.SelectedItem = info;
                    break;
                }
            }
        }

        /// <summary>
        /// Get the information from the panel to set the associated object.
        /// </summary>
        private void GetPanel()
        {
            // With no target there is nowhere to store the values.
            if (dump == null) return;

            // get the name
            dump.Name = this.txtName.Text;

            // get the target directory
            dump.TargetDir = this.txtTargetDir.Text;

            // get the file extension
            dump.FileExtension = this.txtFileExtension.Text;

            // get the dump image boolean
            dump.DumpImage = this.chkDumpImage.Checked;

            // get the dump sender boolean
            dump.DumpSender = this.chkDumpSender.Checked;

            // get the CG format boolean
            dump.CGFormat = this.chkCGFormat.Checked;

            // get the encoding
            if (this.cboEncoding.SelectedItem != null)
                dump.CodePageEnconding = (int)((EncodingInfo)this.cboEncoding.SelectedItem).CodePage;
        }

        #endregion

        #region Events

        /// <summary>
        /// To select the directories where the datas will be saved.
        /// </summary>
        /// <param name="sender">The object which send the event.</param>
        /// <param name="e">The argument of the event.</param>
        private void cmdTargetDir_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog folder = new FolderBrowserDialog())
            {
                // The dialog opens at the current text, and Cancel leaves that text unchanged.
                folder.SelectedPath = this.txtTargetDir.Text;
                if (folder.ShowDialog() == DialogResult.OK)
                    this.txtTargetDir.Text = folder.SelectedPath;
            }
        }

        /// <summary>
        /// To test datas entered in the panel.
        /// </summary>
        /// <param name="sender">The object which send the event.</param>
        /// <param name="e">The argument of the event.</param>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            // check the folder and permission on it
            if (!Test())
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
        }

        #endregion
    }
}

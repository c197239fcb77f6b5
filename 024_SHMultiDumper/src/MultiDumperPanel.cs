/*
 * Edits the settings of a MultiDumper target through the designer-built controls. SetTarget casts
 * the incoming target into the shared dump field and copies its properties into the controls;
 * GetTarget copies the controls back into that same object and returns it. When the target is not
 * a MultiDumper, dump becomes null, the copy methods do nothing and GetTarget returns null. Test
 * checks the required fields and whether the folder can be written, and it can be called from any
 * thread. The constructor builds the controls, then attaches translations, then fills the encoding
 * list, so the list is ready before SetPanel picks an entry from it.
 */
using System;
using System.Windows.Forms;
using System.Security;
using System.Security.Permissions;
using System.IO;
using System.Text;
using SocialHubLibrary;
using TelneRel;
using TelneRel.Logger;

namespace SHMultiDumper
{
    public partial class MultiDumperPanel : UserControl, ITargetPanel
    {

        #region Members
        /// <summary>
        /// The object being edited; null until SetTarget receives a MultiDumper, and set back to
        /// null whenever it receives anything else.
        /// </summary>
        private MultiDumper dump;
        #endregion

        #region Constructor
        public MultiDumperPanel()
        {
            InitializeComponent();

            InitializeLanguage();

            FillEncoding();
        }
        #endregion

        #region Private Methods

        private void InitializeLanguage()
        {
            // Each Push pairs an English key with a lambda that writes T(key) into one control;
            // the keys match the designer's default texts except "Test", which the designer spells
            // "TEST".
            Translator.Instance.Push(x => lblFileExtension.Values.Text = Translator.Instance.T(x), "Extension");
            Translator.Instance.Push(x => lblTargetDir.Values.Text = Translator.Instance.T(x), "Folder");
            Translator.Instance.Push(x => lblName.Values.Text = Translator.Instance.T(x), "Target Name");
            Translator.Instance.Push(x => lblEncoding.Values.Text = Translator.Instance.T(x), "Encoding");
            Translator.Instance.Push(x => chkCGFormat.Text = Translator.Instance.T(x), "CG format");
            Translator.Instance.Push(x => lblAttention.Values.Text = Translator.Instance.T(x), "* parameters are obligatory");
            Translator.Instance.Push(x => chkDumpImage.Text = Translator.Instance.T(x), "Dump image");
            Translator.Instance.Push(x => chkDumpSender.Text = Translator.Instance.T(x), "Add sender to the message");
            Translator.Instance.Push(x => lblTimeStampOrder.Text = Translator.Instance.T(x), "TimeStamp");
            Translator.Instance.Push(x => lblMaxLines.Text = Translator.Instance.T(x), "Limit");
            Translator.Instance.Push(x => cmdTest.Text = Translator.Instance.T(x), "Test");
        }

        #endregion

        #region ITargetPanel Members

        public void SetTarget(ITarget target)
        {
            // A previous target is replaced even when the cast fails, so the panel then no longer
            // refers to it.
            dump = target as MultiDumper;
            if (dump == null) return;
            SetPanel();
        }

        public ITarget GetTarget()
        {
            // Copying the control values first means the returned object reflects unsaved edits in
            // the panel.
            GetPanel();
            return dump;
        }

        #endregion

        #region Private Methods
        private delegate bool TestCallback();
        /// <summary>
        /// Off the UI thread, Invoke reruns Test on the UI thread and returns its result; any
        /// exception raised through Invoke is turned into false.
        /// </summary>
        public bool Test()
        {
            //to allow the thread cross access for this property only the ultimate solution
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
            // The result label is cleared first, so a failure caught below leaves it empty instead
            // of showing a stale message.
            lblResult.Text = string.Empty;
            bool flag = false;
            if (dump == null) {
                lblResult.Text = Translator.Instance.T("The output target is null or empty.");
                return flag;
            }
            // The checks run in a fixed order (name, extension, folder), and only the first one
            // that fails gets focus and a message.
            if (string.IsNullOrEmpty(txtName.Text)) {
                txtName.Focus();
                lblResult.Text = Translator.Instance.T("The output target name is required.");
                return flag;
            }
            if (string.IsNullOrEmpty(txtFileExtension.Text)) {
                txtFileExtension.Focus();
                lblResult.Text = Translator.Instance.T("The file extension is required.");
                return flag;
            }
            if (string.IsNullOrEmpty(txtTargetDir.Text)) {
                txtTargetDir.Focus();
                lblResult.Text = Translator.Instance.T("The folder is required.");
                return flag;
            }
            try
            {
                DirectoryInfo di = new DirectoryInfo(txtTargetDir.Text);
                flag = di.Exists;
                if (!flag) {
                    txtTargetDir.Focus();
                    lblResult.Text = Translator.Instance.T("The folder doesn't exist.");
                    return flag;
                }
                // This compares a write permission for the folder against the permission set
                // granted to the current AppDomain. A temporary file is then created in the folder
                // and deleted again when it is closed.
                PermissionSet writePermission = new PermissionSet(PermissionState.None);
                FileIOPermission fPermission = new FileIOPermission(FileIOPermissionAccess.Write, di.FullName);
                writePermission.AddPermission(fPermission);
                // Both conditions must hold, and because && short-circuits, CanWriteToFolder is
                // only called once the AppDomain grants write permission.
                if (writePermission.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet) && PluginSingleton.CanWriteToFolder(di.FullName))
                {
                    flag = true;
                    lblResult.Text = Translator.Instance.T("Test connection successfully.");
                }
                else 
                {
                    flag = false;
                    lblResult.Text = Translator.Instance.T("The folder is not writable.");
                }
                fPermission = null;
                writePermission = null;
                di = null;    
            }
            catch
            {
                flag = false;
            }
            return flag;
        }

        /// <summary>
        /// Encoding Fill method
        /// </summary>
        private void FillEncoding()
        {
            cboEncoding.Items.Clear();
            // Items are EncodingInfo objects shown by DisplayName; code page 1252 is preselected,
            // and if it is not in the list nothing is selected.
            cboEncoding.Items.AddRange(Encoding.GetEncodings());
            cboEncoding.DisplayMember = "DisplayName";
            foreach (EncodingInfo eninfo in cboEncoding.Items)
            {
                if (eninfo == null) continue;
                if (eninfo.CodePage == 1252)
                {
                    cboEncoding.SelectedItem = eninfo;
                    break;
                }
            }
        }

        /// <summary>
        /// Set the info in the panel
        /// </summary>
        private void SetPanel()
        {
            if (dump == null) return;

            lblTitle.Text = dump.GetKey();
            lblTitle.Values.Image = dump.Avatar;
            txtName.Text = dump.Name;
            txtTargetDir.Text = dump.TargetDir;
            txtFileExtension.Text = dump.FileExtension;
            chkDumpImage.Checked = dump.DumpImage;
            chkDumpSender.Checked = dump.DumpSender;
            chkCGFormat.Checked = dump.CGFormat;
            // The designer limits this box to 5 through 2000 in steps of 100.
            nudMaxLines.Value = dump.Limit;
            // For any other SortOrder value, the radio buttons keep their current state, which is
            // Asc on a new panel.
            if (dump.TimeStampOrder == SortOrder.Ascending) radAsc.Checked = true;
            else if (dump.TimeStampOrder == SortOrder.Descending) radDesc.Checked = true;

            // The match uses a separate GetEncodings array, so selecting it relies on the combo
            // box finding an equal item in its own list; with no matching code page, the earlier
            // selection stays.
            EncodingInfo[] ensInfo = Encoding.GetEncodings();
            if (ensInfo != null)
            {
                foreach (EncodingInfo ein in ensInfo)
                {
                    if (ein == null) continue;
                    if (ein.CodePage == dump.CodePageEnconding)
                    {
                        cboEncoding.SelectedItem = ein;
                        break;
                    }
                }
            }

            ensInfo = null;
        }

        /// <summary>
        /// Set the panels info in the object
        /// </summary>
        private void GetPanel()
        {
            if (dump == null) return;
            dump.Name = txtName.Text;
            dump.TargetDir = txtTargetDir.Text;
            dump.FileExtension = txtFileExtension.Text;
            dump.DumpImage = chkDumpImage.Checked;
            dump.DumpSender = chkDumpSender.Checked;
            dump.CGFormat = chkCGFormat.Checked;
            dump.Limit = (int)nudMaxLines.Value;
            // When neither radio button is checked, the target keeps its current order.
            if (radAsc.Checked) dump.TimeStampOrder = SortOrder.Ascending;
            else if (radDesc.Checked) dump.TimeStampOrder = SortOrder.Descending;
            // With no encoding selected, the target keeps its previous code page instead of being
            // reset.
            if (cboEncoding.SelectedItem != null) dump.CodePageEnconding = ((EncodingInfo)(cboEncoding.SelectedItem)).CodePage;
        }
        #endregion

        #region Events
        private void cmdTargetDir_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog fbd = new FolderBrowserDialog())
            {
                // The dialog opens at the typed folder; Cancel leaves the text box unchanged.
                fbd.SelectedPath = txtTargetDir.Text;
                if (fbd.ShowDialog() == DialogResult.OK) txtTargetDir.Text = fbd.SelectedPath;
            }
        }

        private void cmdTest_Click(object sender, EventArgs e)
        {
            bool flag = Test();
            // Only failures are logged, tagged with the control's Name, which is
            // "MultiDumperPanel" unless set otherwise.
            if (!flag) LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
        }
        #endregion
    }
}

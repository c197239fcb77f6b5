/*
 * Provides the settings editor for a FileWriter target. SetTarget copies the writer's properties
 * into the controls, the user edits them, and GetTarget copies the controls back into the same
 * object before returning it. The encoding list is filled with every encoding the runtime reports,
 * with code page 1252 preselected. SetPanel later moves the selection to the writer's own code
 * page. Test checks the typed values in a fixed order, then checks that the folder exists and is
 * writable, and shows the outcome in lblResult. The Test button logs an error when the test fails.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Drawing;

using SocialHubLibrary;
using TelneRel;

namespace SHDumper
{
    public partial class FileWriterPanel : UserControl,ITargetPanel
    {
        #region Fields
        /// <summary>
        /// Null until SetTarget receives a FileWriter. While it is null, SetPanel and GetPanel do
        /// nothing and Test reports a null target.
        /// </summary>
        private FileWriter dump;
        #endregion

        #region Constructors
        public FileWriterPanel()
        {
            InitializeComponent();
            // FillEncoding needs the combo box that InitializeComponent creates, so it must run
            // after it.
            InitializeLanguage();
            FillEncoding();
        }
        #endregion

        #region Methods
        /// <summary>
        /// Each call registers a lambda together with an English key. The lambda writes the
        /// translation of that key into one control's text.
        /// </summary>
        private void InitializeLanguage()
        {
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(x=>lblFileExtension.Values.Text=Translator.Instance.T(x)),"Extension");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(x=>lblTargetDir.Values.Text=Translator.Instance.T(x)),"Folder");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(x=>lblName.Values.Text=Translator.Instance.T(x)),"Target Name");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(x=>lblEncoding.Values.Text=Translator.Instance.T(x)),"Encoding");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(x=>chkCGFormat.Text=Translator.Instance.T(x)),"CG format");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(x=>lblAttention.Values.Text=Translator.Instance.T(x)),"* parameters are obligatory");
            Translator.Instance.Push<string>(new Translator.TranslateOperation<string>(x=>cmdTest.Text=Translator.Instance.T(x)),"Test");
        }
        #endregion

        #region ITargetPanel
        public void SetTarget(ITarget target)
        {
            // A target of any other type sets dump to null and leaves the controls unchanged, so a
            // later GetTarget returns null.
            dump=target as FileWriter;
            if(dump==null)
                return;
            SetPanel();
        }

        public ITarget GetTarget()
        {
            // The controls are copied back into dump first, so the caller gets the edited original
            // object rather than a new one.
            GetPanel();
            return dump;
        }
        #endregion

        #region Local methods
        private delegate bool TestCallback();
        /// <summary>
        /// When called from another thread, the method re-runs itself on the UI thread through
        /// Invoke, and a failed Invoke counts as false.
        /// </summary>
        public bool Test()
        {
            if(this.InvokeRequired)
            {
                try
                {
                    return (bool)this.Invoke(new TestCallback(Test));
                }catch
                {
                    return false;
                }
            }
            lblResult.Text=String.Empty;
            bool retVal=false;
            // The checks run in this order and stop at the first failure, focusing the box at
            // fault: target, name, extension, folder. IsNullOrEmpty is used, so a value made only
            // of spaces passes.
            if(dump==null)
            {
                lblResult.Text=Translator.Instance.T("The output target is null or empty.");
                return retVal;
            }
            else if(String.IsNullOrEmpty(txtName.Text))
            {
                txtName.Focus();
                lblResult.Text=Translator.Instance.T("The output target name is required.");
                return retVal;
            }
            else if(String.IsNullOrEmpty(txtFileExtension.Text))
            {
                txtFileExtension.Focus();
                lblResult.Text=Translator.Instance.T("The file extension is required.");
                return retVal;
            }
            else if(String.IsNullOrEmpty(txtTargetDir.Text))
            {
                txtTargetDir.Focus();
                lblResult.Text=Translator.Instance.T("The folder is required.");
                return retVal;
            }
            try
            {
                // The folder is tested as typed in the box, not as stored in dump, so the test
                // covers edits that GetPanel has not yet saved.
                DirectoryInfo path=new DirectoryInfo(txtTargetDir.Text);
                retVal=path.Exists;
                if(!retVal)
                {
                    txtTargetDir.Focus();
                    lblResult.Text=Translator.Instance.T("The folder doesn't exist.");
                    return retVal;
                }
                // This asks whether the AppDomain's .NET permission grant covers writing to the
                // folder, and creates a temporary file there.
                System.Security.PermissionSet permset=new System.Security.PermissionSet(System.Security.Permissions.PermissionState.None);
                System.Security.Permissions.FileIOPermission acc=new System.Security.Permissions.FileIOPermission(System.Security.Permissions.FileIOPermissionAccess.Write,path.FullName);
                permset.AddPermission(acc);
                // Both checks must pass. The AppDomain's permission grant must include write
                // access to the full path, and PluginSingleton.CanWriteToFolder must also return
                // true.
                if(permset.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet) && PluginSingleton.CanWriteToFolder(path.FullName))
                {
                    retVal=true;
                    lblResult.Text=Translator.Instance.T("Test connection successfully.");
                }else
                {
                    retVal=false;
                    lblResult.Text=Translator.Instance.T("The folder is not writable.");
                }
                acc=null;
                permset=null;
                path=null;
            }catch
            {
                // An exception, for example from a malformed path string, returns false and leaves
                // lblResult empty, as it was cleared at the start.
                retVal=false;
            }
            return retVal;
        }

        /// <summary>
        /// Shows each encoding from Encoding.GetEncodings by its DisplayName and preselects code
        /// page 1252, which matches FileWriter's default.
        /// </summary>
        private void FillEncoding()
        {
            cboEncoding.Items.Clear();
            cboEncoding.Items.AddRange(Encoding.GetEncodings());
            cboEncoding.DisplayMember="DisplayName";
            foreach(EncodingInfo item in cboEncoding.Items)
            {
                if(item==null)
                    continue;
                if(item.CodePage!=1252)
                    continue;
                cboEncoding.SelectedItem=item;
                break;
            }
        }

        /// <summary>
        /// If no listed encoding has dump's code page, the earlier selection in the combo box
        /// stays.
        /// </summary>
        private void SetPanel()
        {
            if(dump==null)
                return;
            lblTitle.Text=dump.GetKey();
            lblTitle.Values.Image=dump.Avatar;
            txtName.Text=dump.Name;
            txtTargetDir.Text=dump.TargetDir;
            txtFileExtension.Text=dump.FileExtension;
            chkCGFormat.Checked=dump.CGFormat;
            foreach(EncodingInfo item in Encoding.GetEncodings())
            {
                if(item==null)
                    continue;
                if(item.CodePage!=dump.CodePageEnconding)
                    continue;
                cboEncoding.SelectedItem=item;
                break;
            }
        }

        /// <summary>
        /// If no encoding is selected, CodePageEnconding keeps its previous value.
        /// </summary>
        private void GetPanel()
        {
            if(dump==null)
                return;
            dump.Name=txtName.Text;
            dump.TargetDir=txtTargetDir.Text;
            dump.FileExtension=txtFileExtension.Text;
            dump.CGFormat=chkCGFormat.Checked;
            if(cboEncoding.SelectedItem!=null)
                dump.CodePageEnconding=((EncodingInfo)cboEncoding.SelectedItem).CodePage;
        }

        private void cmdTargetDir_Click(object sender,EventArgs e)
        {
            using(FolderBrowserDialog dlg=new FolderBrowserDialog())
            {
                // The dialog opens at the folder currently typed in the box, and the text is only
                // replaced when the user confirms with OK.
                dlg.SelectedPath=txtTargetDir.Text;
                if(dlg.ShowDialog()==DialogResult.OK)
                    txtTargetDir.Text=dlg.SelectedPath;
            }
        }

        private void cmdTest_Click(object sender,EventArgs e)
        {
            // Name here is this control's own name, which the designer sets to FileWriterPanel,
            // not the target's name.
            if(!Test())
                TelneRel.Logger.LoggerFactory.Instance.AddLog(new TelneRel.Logger.STRUCT_Log(DateTime.Now,TelneRel.Logger.ENUM_LogType.ERROR,Name+" test connection failed."));
        }
        #endregion
    }
}

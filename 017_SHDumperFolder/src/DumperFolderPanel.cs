using System;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using SocialHubLibrary;
using TelneRel;

namespace SHDumperFolder
{
    /// <summary>
    /// Settings panel of the DumperFolder target: its name, folder, file extension, encoding and
    /// CG format.
    /// </summary>
    public class DumperFolderPanel : UserControl, ITargetPanel
    {
        private DumperFolder dumper;

        private KryptonPanel pnlMain;
        private KryptonLabel lblTitle, lblName, lblTargetDir, lblFileExtension, lblEncoding, lblAttention, lblResult;
        private KryptonTextBox txtName, txtTargetDir, txtFileExtension;
        private ButtonSpecAny cmdTargetDir;
        private KryptonComboBox cboEncoding;
        private KryptonCheckBox chkCGFormat;
        private KryptonButton cmdTest;

        public DumperFolderPanel()
        {
            InitializeComponent();
            InitializeLanguage();
            FillEncoding();
        }

        private void InitializeLanguage()
        {
            Translator.Instance.Push<string>(x => lblName.Values.Text = Translator.Instance.T(x), "Target Name");
            Translator.Instance.Push<string>(x => lblTargetDir.Values.Text = Translator.Instance.T(x), "Folder");
            Translator.Instance.Push<string>(x => lblFileExtension.Values.Text = Translator.Instance.T(x), "Extension");
            Translator.Instance.Push<string>(x => lblEncoding.Values.Text = Translator.Instance.T(x), "Encoding");
            Translator.Instance.Push<string>(x => chkCGFormat.Text = Translator.Instance.T(x), "CG format");
            Translator.Instance.Push<string>(x => lblAttention.Values.Text = Translator.Instance.T(x), "* parameters are obligatory");
            Translator.Instance.Push<string>(x => cmdTest.Text = Translator.Instance.T(x), "Test");
        }

        public void SetTarget(ITarget target)
        {
            dumper = target as DumperFolder;
            if (dumper == null) return;
            lblTitle.Text = dumper.GetKey();
            lblTitle.Values.Image = dumper.Avatar;
            txtName.Text = dumper.Name;
            txtTargetDir.Text = dumper.TargetDir;
            txtFileExtension.Text = dumper.FileExtension;
            chkCGFormat.Checked = dumper.CGFormat;
            foreach (EncodingInfo item in cboEncoding.Items)
                if (item.CodePage == dumper.CodePageEnconding) cboEncoding.SelectedItem = item;
        }

        /// <summary>Copies the fields into the target and returns it; null when SetTarget had no DumperFolder.</summary>
        public ITarget GetTarget()
        {
            if (dumper == null) return null;
            dumper.Name = txtName.Text;
            dumper.TargetDir = txtTargetDir.Text;
            dumper.FileExtension = txtFileExtension.Text;
            dumper.CGFormat = chkCGFormat.Checked;
            if (cboEncoding.SelectedItem != null) dumper.CodePageEnconding = ((EncodingInfo)cboEncoding.SelectedItem).CodePage;
            return dumper;
        }

        /// <summary>Checks name, extension and folder in that order and focuses the first that fails.</summary>
        public bool Test()
        {
            lblResult.Text = string.Empty;
            string error = null;
            Control wrong = null;
            if (dumper == null) error = "The output target is null or empty.";
            else if (string.IsNullOrEmpty(txtName.Text)) { error = "The output target name is required."; wrong = txtName; }
            else if (string.IsNullOrEmpty(txtFileExtension.Text)) { error = "The file extension is required."; wrong = txtFileExtension; }
            else if (string.IsNullOrEmpty(txtTargetDir.Text)) { error = "The folder is required."; wrong = txtTargetDir; }
            else if (!Directory.Exists(txtTargetDir.Text)) { error = "The folder doesn't exist."; wrong = txtTargetDir; }
            if (wrong != null) wrong.Focus();
            lblResult.Text = Translator.Instance.T(error ?? "Test connection successfully.");
            return error == null;
        }

        private void FillEncoding()
        {
            cboEncoding.Items.Clear();
            cboEncoding.Items.AddRange(Encoding.GetEncodings());
            cboEncoding.DisplayMember = "DisplayName";
            foreach (EncodingInfo item in cboEncoding.Items)
                if (item.CodePage == 1252) cboEncoding.SelectedItem = item;
        }

        private void cmdTargetDir_Click(object sender, EventArgs e)
        {
            using (FolderBrowserDialog dlg = new FolderBrowserDialog { SelectedPath = txtTargetDir.Text })
                if (dlg.ShowDialog() == DialogResult.OK) txtTargetDir.Text = dlg.SelectedPath;
        }

        private void cmdTest_Click(object sender, EventArgs e)
        {
            if (!Test())
                TelneRel.Logger.LoggerFactory.Instance.AddLog(new TelneRel.Logger.STRUCT_Log(DateTime.Now, TelneRel.Logger.ENUM_LogType.ERROR, Name + " test connection failed."));
        }

        private KryptonLabel Label(string text, int y)
        {
            KryptonLabel label = new KryptonLabel { LabelStyle = LabelStyle.AlternateControl, Location = new Point(13, y), Size = new Size(138, 29) };
            label.Values.Text = text;
            pnlMain.Controls.Add(label);
            return label;
        }

        private T Field<T>(T field, int y) where T : Control
        {
            field.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            field.Location = new Point(157, y);
            field.Size = new Size(75, 20);
            pnlMain.Controls.Add(field);
            return field;
        }

        private void InitializeComponent()
        {
            Size = new Size(246, 257);
            pnlMain = new KryptonPanel { Size = Size, Dock = DockStyle.Fill, PanelBackStyle = PaletteBackStyle.PanelAlternate };
            lblTitle = new KryptonLabel { AutoSize = false, LabelStyle = LabelStyle.AlternateControl, Location = new Point(3, 3), Size = new Size(240, 29), Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right };
            lblResult = new KryptonLabel { AutoSize = false, LabelStyle = LabelStyle.AlternateControl, Location = new Point(3, 225), Size = new Size(240, 29), Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right };
            pnlMain.Controls.Add(lblTitle);
            pnlMain.Controls.Add(lblResult);
            lblName = Label("Target Name", 38);
            txtName = Field(new KryptonTextBox(), 41);
            lblTargetDir = Label("Folder", 66);
            txtTargetDir = Field(new KryptonTextBox(), 69);
            cmdTargetDir = new ButtonSpecAny { Style = PaletteButtonStyle.Standalone, Type = PaletteButtonSpecStyle.FormMaximise };
            cmdTargetDir.Click += cmdTargetDir_Click;
            txtTargetDir.ButtonSpecs.AddRange(new[] { cmdTargetDir });
            lblFileExtension = Label("Extension", 94);
            txtFileExtension = Field(new KryptonTextBox(), 97);
            lblEncoding = Label("Encoding", 122);
            cboEncoding = Field(new KryptonComboBox { DropDownStyle = ComboBoxStyle.DropDownList, DropDownWidth = 154 }, 124);
            chkCGFormat = new KryptonCheckBox { LabelStyle = LabelStyle.AlternateControl, Location = new Point(13, 149), Size = new Size(115, 29) };
            lblAttention = new KryptonLabel { LabelStyle = LabelStyle.BoldControl, Location = new Point(13, 178), Size = new Size(160, 20) };
            cmdTest = new KryptonButton { Anchor = AnchorStyles.Bottom, Location = new Point(63, 198), Size = new Size(120, 25) };
            cmdTest.Click += cmdTest_Click;
            pnlMain.Controls.Add(chkCGFormat);
            pnlMain.Controls.Add(lblAttention);
            pnlMain.Controls.Add(cmdTest);
            Controls.Add(pnlMain);
        }
    }
}

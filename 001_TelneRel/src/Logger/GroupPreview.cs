/*
 * Header-group control that shows a log text preview in a wrapped label. Its header buttons copy
 * that text to the clipboard, open the logger's current folder in Explorer, and open LogFile in
 * Notepad. Initialize supplies the AbstractLogger whose CurrentFolder the folder button uses, and
 * the host sets LogFile and Preview. The heading text is translated through Translator when the
 * control is constructed.
 */
namespace TelneRel.Logger {
    using System;
    using System.Windows.Forms;
    using TelneRel.Forms;

    public class GroupPreview : ComponentFactory.Krypton.Toolkit.KryptonHeaderGroup {

        #region Properties
        private AbstractLogger _Logger;
        private string _sLogFile = string.Empty;

        private ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup cmdCopyClipboard;
        private ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup cmdOpenLogFolder;
        private ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup cmdSendEmail;
        private ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup cmdOpenLogNotepad;
        private ComponentFactory.Krypton.Toolkit.KryptonWrapLabel lblPreview;
        private System.ComponentModel.IContainer components = null;

        public string LogFile {
            get { return this._sLogFile; }
            set { this._sLogFile = value; }
        }

        public string Preview {
            get {
                if (this.lblPreview == null) return string.Empty;
                return this.lblPreview.Text;
            }
            set {
                if (this.lblPreview == null) return;
                this.lblPreview.Text = value;
            }
        }
        #endregion

        public GroupPreview() {
            this.InitializeComponent();
            this.InitializeLanguage();
        }

        private void InitializeLanguage() {
            // Registers a callback with Translator that sets the heading to the translation of
            // "Show Logs".
            Translator.Instance.Push<string>((x) => { this.ValuesPrimary.Heading = Translator.Instance.T(x); }, "Show Logs");
        }

        public void Initialize(AbstractLogger log) {
            this._Logger = log;
        }

        /// <summary>
        /// The email button is not changed here and stays hidden.
        /// </summary>
        public void CommandEnabled(ComponentFactory.Krypton.Toolkit.ButtonEnabled bEnabled) {
            this.cmdOpenLogFolder.Enabled = bEnabled;
            this.cmdCopyClipboard.Enabled = bEnabled;
            this.cmdOpenLogNotepad.Enabled = bEnabled;
        }

        private void cmdOpenLogNotepad_Click(object sender, EventArgs e) {
            if (!string.IsNullOrEmpty(this._sLogFile))
                System.Diagnostics.Process.Start("notepad.exe", this._sLogFile);
        }

        private void cmdSendEmail_Click(object sender, EventArgs e) {
        }

        private void cmdOpenLogFolder_Click(object sender, EventArgs e) {
            if (this._Logger == null) return;
            // Does nothing until Initialize has been called and the logger has a CurrentFolder,
            // which YearLoggerLE sets in getFileFromDate.
            if (!string.IsNullOrEmpty(this._Logger.CurrentFolder)) System.Diagnostics.Process.Start("Explorer.exe", this._Logger.CurrentFolder);
        }

        private void cmdCopyClipboard_Click(object sender, EventArgs e) {
            string sPreview = this.lblPreview.Text;
            if (string.IsNullOrEmpty(sPreview)) return;
            // Passing false for copy means the text is not kept on the clipboard after the
            // application exits; the call retries up to 5 times, 200 ms apart, if the clipboard is
            // busy.
            System.Windows.Forms.Clipboard.SetDataObject(sPreview, false, 5, 200);
            TelneRel.Forms.MessageBox.ShowAsync(Translator.Instance.T("Copied on clipboard"), "Log Form", 2, MessageBoxIcon.Information);
        }

        protected override void Dispose(bool disposing) {
            if (disposing && this.components != null) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent() {
            this.cmdCopyClipboard = new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.cmdOpenLogFolder = new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.cmdSendEmail = new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.cmdOpenLogNotepad = new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup();
            this.lblPreview = new ComponentFactory.Krypton.Toolkit.KryptonWrapLabel();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.Panel.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupPreview
            // 
            this.AllowButtonSpecToolTips = true;
            this.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecHeaderGroup[] {
                this.cmdCopyClipboard,
                this.cmdOpenLogFolder,
                this.cmdSendEmail,
                this.cmdOpenLogNotepad});
            this.HeaderStylePrimary = ComponentFactory.Krypton.Toolkit.HeaderStyle.Secondary;
            this.HeaderVisibleSecondary = false;
            this.Location = new System.Drawing.Point(0, 0);
            this.Size = new System.Drawing.Size(550, 100);
            this.Name = "groupPreview";
            this.Panel.Controls.Add(this.lblPreview);
            this.TabIndex = 50;
            this.ValuesPrimary.Heading = "Show Logs";
            this.ValuesPrimary.Image = TelneRel.Properties.Resources.view;
            // 
            // cmdCopyClipboard
            // 
            this.cmdCopyClipboard.Enabled = ComponentFactory.Krypton.Toolkit.ButtonEnabled.Container;
            this.cmdCopyClipboard.Image = TelneRel.Properties.Resources.copy16;
            this.cmdCopyClipboard.ToolTipBody = "Copy to ClipBoard";
            this.cmdCopyClipboard.UniqueName = "2C8D8FCF320145D2FD99FB6CB7DBF740";
            this.cmdCopyClipboard.Click += new System.EventHandler(this.cmdCopyClipboard_Click);
            // 
            // cmdOpenLogFolder
            // 
            this.cmdOpenLogFolder.Enabled = ComponentFactory.Krypton.Toolkit.ButtonEnabled.Container;
            this.cmdOpenLogFolder.Image = TelneRel.Properties.Resources.clofolder;
            this.cmdOpenLogFolder.ToolTipBody = "Open Folder with Explorer";
            this.cmdOpenLogFolder.UniqueName = "195E5933E8854900B8B3946A79089D50";
            this.cmdOpenLogFolder.Click += new System.EventHandler(this.cmdOpenLogFolder_Click);
            // 
            // cmdSendEmail
            // 
            this.cmdSendEmail.Enabled = ComponentFactory.Krypton.Toolkit.ButtonEnabled.Container;
            this.cmdSendEmail.Image = TelneRel.Properties.Resources.email;
            this.cmdSendEmail.ToolTipBody = "Send Log to Support";
            this.cmdSendEmail.UniqueName = "E0A25207CC224E66849A4E1B6302F0A5";
            this.cmdSendEmail.Click += new System.EventHandler(this.cmdSendEmail_Click);
            this.cmdSendEmail.Visible = false;
            // 
            // cmdOpenLogNotepad
            // 
            this.cmdOpenLogNotepad.Enabled = ComponentFactory.Krypton.Toolkit.ButtonEnabled.Container;
            this.cmdOpenLogNotepad.Image = TelneRel.Properties.Resources.notepad16x16;
            this.cmdOpenLogNotepad.ToolTipBody = "Open with NotePad";
            this.cmdOpenLogNotepad.UniqueName = "63A09BD99A7D42FADD97F26FC2C068FF";
            this.cmdOpenLogNotepad.Click += new System.EventHandler(this.cmdOpenLogNotepad_Click);
            // 
            // lblPreview
            // 
            this.lblPreview.AutoSize = false;
            this.lblPreview.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lblPreview.Font = new System.Drawing.Font("Segoe UI", 13.5F, System.Drawing.FontStyle.Bold);
            this.lblPreview.ForeColor = System.Drawing.Color.FromArgb(30, 57, 91);
            this.lblPreview.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
            this.lblPreview.Location = new System.Drawing.Point(0, 0);
            this.lblPreview.Name = "lblPreview";
            this.lblPreview.Size = new System.Drawing.Size(548, 73);
            this.lblPreview.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.Panel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
        }
    }
}

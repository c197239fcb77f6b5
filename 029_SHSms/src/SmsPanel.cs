/*
 * Edits the settings of an Sms source (port, baud rate, timeout, message status, privacy flags and
 * avatar merge options) and tests its modem connection. SetSource binds an Sms and copies its
 * values into the controls through SetPanel. GetSource copies the control values back through
 * GetPanel and returns that same object. The constructor fills the combos before any SetPanel
 * call, because SetPanel selects items that must already be in the lists. The Test button starts
 * CheckSignal asynchronously, and Test then marshals itself back onto the UI thread to poll the
 * port.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO.Ports;
using System.Windows.Forms;
using TelneRel;
using TelneRel.Logger;
using SocialHubLibrary;
using GsmComm.GsmCommunication;
using ComponentFactory.Krypton.Toolkit;

namespace SHSms
{
    public class SmsPanel : UserControl, ISourcePanel
    {
        /// <summary>
        /// The bound source. It is null until SetSource receives an Sms, and every method that
        /// reads it checks for null first.
        /// </summary>
        private Sms sms;
        private KryptonPanel pnlMain;
        private KryptonNumericUpDown nudTimeout;
        private KryptonComboBox cboBaudrate;
        private KryptonLabel lblTimeout;
        private KryptonLabel lblBaudrate;
        private KryptonLabel lblComPort;
        private KryptonTextBox txtName;
        private KryptonLabel lblName;
        private KryptonCheckBox chkSmsDelete;
        private KryptonComboBox cboSmsStatus;
        private KryptonLabel lblSmsStatus;
        private KryptonCheckBox chkHidePhoneNumber;
        private KryptonComboBox cboPortCom;
        private ButtonSpecAny cmdRefresh;
        /// <summary>
        /// Shows 10 bars in total, set by Test from the modem's signal value divided by 3.
        /// </summary>
        private GsmSignal signalBars;
        private KryptonHeaderGroup groupSignal;
        private KryptonLabel lblCommInfo;
        private KryptonLabel lblCommOpen;
        private KryptonLabel lblAttention;
        private KryptonButton cmdTest;
        private KryptonLabel lblResult;
        private KryptonLabel lblTitle;
        private KryptonButton cmdAvatar;
        private KryptonCheckBox chkMergeImages;
        private KryptonComboBox cboEnumAnchor;
        private KryptonCheckBox chkPollingMode;
        private KryptonCheckBox chkHideBody;
        private KryptonCheckBox chkHideSender;
        private KryptonCheckBox chkHideImage;
        private KryptonComboBox cboEnumScale;
        private System.ComponentModel.IContainer components = null;
        public SmsPanel()
        {
            this.InitializeComponent();
            this.InitializeLanguage();
            this.FillCombos();
        }

        /// <summary>
        /// For each caption, registers with the Translator a setter on the control together with
        /// its untranslated text.
        /// </summary>
        private void InitializeLanguage()
        {
            Translator.Instance.Push((x) => this.chkHidePhoneNumber.Values.Text = Translator.Instance.T(x), "Hide phone number");
            Translator.Instance.Push((x) => this.chkSmsDelete.Values.Text = Translator.Instance.T(x), "Delete SMS from SIM");
            Translator.Instance.Push((x) => this.chkPollingMode.Values.Text = Translator.Instance.T(x), "Polling mode");
            Translator.Instance.Push((x) => this.lblSmsStatus.Values.Text = Translator.Instance.T(x), "Status");
            Translator.Instance.Push((x) => this.lblTimeout.Values.Text = Translator.Instance.T(x), "Timeout seconds");
            Translator.Instance.Push((x) => this.lblBaudrate.Values.Text = Translator.Instance.T(x), "Baudrate");
            Translator.Instance.Push((x) => this.lblComPort.Values.Text = Translator.Instance.T(x), "Port");
            Translator.Instance.Push((x) => this.lblName.Values.Text = Translator.Instance.T(x), "Source Name");
            Translator.Instance.Push((x) => this.groupSignal.ValuesPrimary.Heading = Translator.Instance.T(x), "Check Signal");
            Translator.Instance.Push((x) => this.lblCommOpen.Values.Text = Translator.Instance.T(x), "Status:");
            Translator.Instance.Push((x) => this.lblCommInfo.Values.Text = Translator.Instance.T(x), "Operator:");
            Translator.Instance.Push((x) => this.lblAttention.Values.Text = Translator.Instance.T(x), "* parameters are obligatory");
            Translator.Instance.Push((x) => this.cmdTest.Text = Translator.Instance.T(x), "Test");
            Translator.Instance.Push((x) => this.chkMergeImages.Text = Translator.Instance.T(x), "Merge avatar with message image");
            Translator.Instance.Push((x) => this.chkHideImage.Text = Translator.Instance.T(x), "Hide image");
            Translator.Instance.Push((x) => this.chkHideSender.Text = Translator.Instance.T(x), "Hide sender");
            Translator.Instance.Push((x) => this.chkHideBody.Text = Translator.Instance.T(x), "Hide body");
        }

        /// <summary>
        /// A source that is not an Sms sets the field to null and leaves the controls unchanged, so
        /// a later GetSource returns null.
        /// </summary>
        public void SetSource(ISource source)
        {
            this.sms = source as Sms;
            if (this.sms == null)
                return;

            this.SetPanel();
        }

        /// <summary>
        /// Writes the current control values into the bound Sms before returning it, so callers
        /// always get the edited state.
        /// </summary>
        public ISource GetSource()
        {
            this.GetPanel();

            return this.sms;
        }

        /// <summary>
        /// Lets Test pass itself to Control.Invoke when it is called off the UI thread.
        /// </summary>
        delegate bool TestCallback();
        public bool Test()
        {
            // CheckSignal calls Test from an asynchronous delegate, so this branch re-enters Test
            // synchronously on the UI thread. Any exception raised through Invoke makes Test
            // return false.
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

            try
            {
                this.ResetSignal();

                if (this.sms == null)
                {
                    this.lblResult.Text = Translator.Instance.T("The output target is null or empty.");
                    return false;
                }
                if (this.signalBars == null)
                {
                    this.lblResult.Text = Translator.Instance.T("The output target is null or empty.");
                    return false;
                }
                // The name is required before the port is touched. The port itself is not
                // validated here, and Convert.ToString gives an empty string when no port is
                // selected.
                if (string.IsNullOrEmpty(this.txtName.Text))
                {
                    this.txtName.Focus();
                    this.lblResult.Text = Translator.Instance.T("The output target name is required.");
                    return false;
                }
                // The status combo gets no default selection in FillCombos, so the test fails here
                // until the user picks a status or SetPanel sets one.
                if (this.cboSmsStatus.SelectedItem == null)
                {
                    this.lblResult.Text = Translator.Instance.T("The sms status is required.");
                    return false;
                }
                if (this.cboBaudrate.SelectedItem == null)
                {
                    this.lblResult.Text = Translator.Instance.T("The baudrate is required.");
                    return false;
                }

                // i counts down from 10 to 0, which makes 11 attempts. The current value is shown
                // as a countdown in the signal group's description.
                int i = 10;
                bool opened = false;
                int timeout = (int)this.nudTimeout.Value;
                int nBaudRate = (int)this.cboBaudrate.SelectedItem;
                string sPortCom = Convert.ToString(this.cboPortCom.SelectedItem);
                while (i >= 0)
                {
                    this.groupSignal.ValuesPrimary.Description = i.ToString();
                    i--;
                    TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(1000d);
                    // Stops polling if the panel is being torn down or the source was unbound
                    // during the wait.
                    if (this.Disposing) break;
                    if (this.IsDisposed) break;
                    if (this.sms == null) break;

                    bool isOpen = this.sms.IsOpen(sPortCom, nBaudRate, timeout);
                    if (isOpen)
                        this.lblCommOpen.Values.ExtraText = Translator.Instance.T("OPEN");
                    else
                    {
                        this.lblResult.Text = Translator.Instance.T("COM port can't be open.");
                        this.lblCommOpen.Values.ExtraText = Translator.Instance.T("NOT OPEN");
                    }
                    // A failed attempt moves on to the next one. Once any attempt opens the port,
                    // opened stays true, and the loop does not stop on success but runs all
                    // attempts.
                    if (!isOpen) continue;
                    opened = true;

                    this.lblCommInfo.Values.ExtraText = this.sms.GetOperator(sPortCom, nBaudRate, timeout);
                    if (string.IsNullOrEmpty(this.lblCommInfo.Values.ExtraText))
                    {
                        this.lblResult.Text = Translator.Instance.T("Operator info can't be download.");
                        this.lblCommInfo.Values.ExtraText = Translator.Instance.T("ERROR");
                    }
                    else
                    {
                        this.lblResult.Text = Translator.Instance.T("Test connection successfully.");
                    }

                    int iSignal = this.sms.CheckSignal(sPortCom, nBaudRate, timeout);
                    // Scales the signal value onto the 10-bar display by truncation. For example,
                    // 31 / 3.0 = 10.33 gives 10 bars, and 14 gives 4.
                    uint iBars = (uint)(iSignal / 3.0);
                    this.signalBars.ActiveBars = iBars;
                }
                // Clears every indicator, including the success or error text, once the loop
                // finishes. After this point the outcome is carried only by the return value and
                // CheckSignal's log entry.
                this.ResetSignal();
                if (!opened) return false;
            }
            catch
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// The baud rates are stored as boxed ints. Test and GetPanel cast SelectedItem straight to
        /// int, and SetPanel selects by the Sms's int value.
        /// </summary>
        private void FillCombos()
        {
            this.cboBaudrate.Items.Clear();
            this.cboBaudrate.Items.Add(2400);
            this.cboBaudrate.Items.Add(4800);
            this.cboBaudrate.Items.Add(9600);
            this.cboBaudrate.Items.Add(19200);
            this.cboBaudrate.Items.Add(38400);
            this.cboBaudrate.Items.Add(57600);
            this.cboBaudrate.Items.Add(115200);
            this.cboBaudrate.Items.Add(230400);

            // SetPanel and GetPanel treat the enum combo items as description strings and convert
            // them with EnumDescription.GetDescription and GetValue.
            EnumDescription.FillEnumCombo(ref this.cboSmsStatus, typeof(PhoneMessageStatus), true);
            this.LoadPortCom();
            EnumDescription.FillEnumCombo(ref this.cboEnumAnchor, typeof(Anchor), true);
            if (this.cboEnumAnchor.Items.Count > 0) this.cboEnumAnchor.SelectedIndex = 0;
            EnumDescription.FillEnumCombo(ref this.cboEnumScale, typeof(ImageScale), true);
            if (this.cboEnumScale.Items.Count > 0) this.cboEnumScale.SelectedIndex = 0;
        }

        /// <summary>
        /// Rebuilds the port list from the ports the system reports now and keeps the earlier
        /// choice where possible. The selection is read before Clear, because clearing the list
        /// discards it.
        /// </summary>
        private void LoadPortCom()
        {
            string oldSelection = string.Empty;
            if (this.cboPortCom.SelectedItem != null)
                oldSelection = Convert.ToString(this.cboPortCom.SelectedItem);

            this.cboPortCom.Items.Clear();
            string[] outputTargetNames = SerialPort.GetPortNames();
            if (outputTargetNames == null) return;
            // Sorting uses the default string order, so COM1, COM3 and COM10 are listed as COM1,
            // COM10, COM3.
            Array.Sort(outputTargetNames);
            this.cboPortCom.Items.AddRange(outputTargetNames);
            outputTargetNames = null;
            // With no earlier choice, the first port is selected. Otherwise the earlier port name
            // is selected again by value.
            if (string.IsNullOrEmpty(oldSelection))
            {
                if (this.cboPortCom.Items.Count > 0)
                    this.cboPortCom.SelectedIndex = 0;
            }
            else
            {
                this.cboPortCom.SelectedItem = oldSelection;
            }
        }

        private void cmdRefresh_Click(object sender, EventArgs e)
        {
            this.LoadPortCom();
        }

        /// <summary>
        /// Copies each Sms property into its control. Enum properties are selected by their
        /// description text, and the baud rate by its int value.
        /// </summary>
        private void SetPanel()
        {
            if (this.sms == null)
                return;

            this.lblTitle.Text = this.sms.GetKey();
            this.lblTitle.Values.Image = Properties.Resources.sms;
            // The button shows a 16x16 copy of the stored avatar.
            this.cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(this.sms.Avatar, 16, 16);

            this.txtName.Text = this.sms.Name;
            if (this.cboSmsStatus.Items.Count > 0) this.cboSmsStatus.SelectedItem = EnumDescription.GetDescription(this.sms.MessageStatus);
            this.cboPortCom.SelectedItem = this.sms.PortName;
            this.nudTimeout.Value = this.sms.Timeout;
            if (this.cboBaudrate.Items.Count > 0) this.cboBaudrate.SelectedItem = this.sms.BaudRate;
            this.chkSmsDelete.Checked = this.sms.MessageDelete;
            this.chkHidePhoneNumber.Checked = this.sms.HidePhoneNumber;
            this.chkMergeImages.Checked = this.sms.MergeAvatar;
            this.chkPollingMode.Checked = this.sms.PollingMode;
            this.chkHideImage.Checked = this.sms.HideImage;
            this.chkHideSender.Checked = this.sms.HideSender;
            this.chkHideBody.Checked = this.sms.HideBody;
            if (this.cboEnumAnchor.Items.Count > 0) this.cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(this.sms.MergeAvatarPosition);
            if (this.cboEnumScale.Items.Count > 0) this.cboEnumScale.SelectedItem = EnumDescription.GetDescription(this.sms.MergeAvatarScale);
        }

        /// <summary>
        /// The name, port, timeout and check boxes are always written back. The status, baud rate,
        /// anchor and scale are written only when their combo has a selection, so an empty combo
        /// keeps the Sms's previous value.
        /// </summary>
        private void GetPanel()
        {
            if (this.sms == null)
                return;

            this.sms.Name = this.txtName.Text;
            if (this.cboSmsStatus.SelectedItem != null) this.sms.MessageStatus = (PhoneMessageStatus)(EnumDescription.GetValue(typeof(PhoneMessageStatus), Convert.ToString(this.cboSmsStatus.SelectedItem)));
            // With no port selected, Convert.ToString yields an empty string, and that is stored
            // as the port name.
            this.sms.PortName = Convert.ToString(this.cboPortCom.SelectedItem);
            this.sms.Timeout = (int)this.nudTimeout.Value;
            if (this.cboBaudrate.SelectedItem != null) this.sms.BaudRate = (int)this.cboBaudrate.SelectedItem;
            this.sms.MessageDelete = this.chkSmsDelete.Checked;
            this.sms.HidePhoneNumber = this.chkHidePhoneNumber.Checked;
            this.sms.MergeAvatar = this.chkMergeImages.Checked;
            this.sms.PollingMode = this.chkPollingMode.Checked;
            this.sms.HideImage = this.chkHideImage.Checked;
            this.sms.HideSender = this.chkHideSender.Checked;
            this.sms.HideBody = this.chkHideBody.Checked;

            if (this.cboEnumAnchor.SelectedItem != null) this.sms.MergeAvatarPosition = (Anchor)(EnumDescription.GetValue(typeof(Anchor), Convert.ToString(this.cboEnumAnchor.SelectedItem)));
            if (this.cboEnumScale.SelectedItem != null) this.sms.MergeAvatarScale = (ImageScale)(EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(this.cboEnumScale.SelectedItem)));
        }

        /// <summary>
        /// Loads the chosen image twice: once at full size as the Sms avatar and once at 16x16 as
        /// the button image. The button is updated even when no source is bound.
        /// </summary>
        private void cmdAvatar_Click(object sender, EventArgs e)
        {
            if (this.cmdAvatar == null)
                return;

            using (OpenFileDialog ofd = new OpenFileDialog())
            {
                ofd.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF|Tga files (*.tga)|*.TGA|Flash Swf files (*.swf)|*.SWF|Bitmap files (*.bmp)|*.BMP|Jpeg files (*.jpg)|*.JPG;*.JPEG|Gif files (*.gif)|*.GIF|Png files (*.png)|*.PNG|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF|Ico files (*.ico)|*.ICO|Wmf files (*.wmf)|*.WMF|Emf files (*.emf)|*.EMF|Exif files (*.exif)|*.EXIF";
                ofd.FilterIndex = 0;
                if (ofd.ShowDialog() == DialogResult.OK)
                {
                    if (!string.IsNullOrEmpty(ofd.FileName))
                    {
                        if (this.sms != null) this.sms.Avatar = PluginSingleton.GetAvatar(ofd.FileName);
                        this.cmdAvatar.Values.Image = PluginSingleton.GetAvatar(ofd.FileName, 16, 16);
                    }
                }
            }
        }

        /// <summary>
        /// Runs off the UI thread through cmdTest_Click. this.Name is the control's own Name, which
        /// InitializeComponent sets to SmsPanel, not the source name typed in txtName.
        /// </summary>
        private void CheckSignal()
        {
            if (!this.Test())
                LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.ERROR, this.Name + " test connection failed."));
        }

        /// <summary>
        /// Returns the result label, countdown, port status, operator text and bars to their empty
        /// state. Test calls it both before and after polling.
        /// </summary>
        private void ResetSignal()
        {
            this.lblResult.Text = string.Empty;
            this.groupSignal.ValuesPrimary.Description = string.Empty;
            this.lblCommOpen.Values.ExtraText = string.Empty;
            this.lblCommInfo.Values.ExtraText = string.Empty;

            if (this.signalBars != null)
                this.signalBars.ActiveBars = 0;
        }

        /// <summary>
        /// Starts CheckSignal through the delegate's BeginInvoke with no callback, so the click
        /// handler returns immediately.
        /// </summary>
        private void cmdTest_Click(object sender, EventArgs e)
        {
            MethodInvoker mi = new MethodInvoker(this.CheckSignal);
            mi.BeginInvoke(null, null);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout. The refresh button is hosted inside the port combo's ButtonSpecs and
        /// reloads the port list. The timeout control accepts 100 to 5000 in steps of 100, and the
        /// signal display has 10 bars.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlMain = new KryptonPanel();
            this.cboEnumScale = new KryptonComboBox();
            this.chkHideBody = new KryptonCheckBox();
            this.chkHideSender = new KryptonCheckBox();
            this.chkHideImage = new KryptonCheckBox();
            this.chkPollingMode = new KryptonCheckBox();
            this.cboEnumAnchor = new KryptonComboBox();
            this.cmdAvatar = new KryptonButton();
            this.lblTitle = new KryptonLabel();
            this.lblResult = new KryptonLabel();
            this.lblAttention = new KryptonLabel();
            this.cmdTest = new KryptonButton();
            this.groupSignal = new KryptonHeaderGroup();
            this.lblCommInfo = new KryptonLabel();
            this.lblCommOpen = new KryptonLabel();
            this.signalBars = new GsmSignal();
            this.cboPortCom = new KryptonComboBox();
            this.cmdRefresh = new ButtonSpecAny();
            this.chkHidePhoneNumber = new KryptonCheckBox();
            this.chkSmsDelete = new KryptonCheckBox();
            this.cboSmsStatus = new KryptonComboBox();
            this.lblSmsStatus = new KryptonLabel();
            this.nudTimeout = new KryptonNumericUpDown();
            this.cboBaudrate = new KryptonComboBox();
            this.lblTimeout = new KryptonLabel();
            this.lblBaudrate = new KryptonLabel();
            this.lblComPort = new KryptonLabel();
            this.txtName = new KryptonTextBox();
            this.lblName = new KryptonLabel();
            this.chkMergeImages = new KryptonCheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
            this.pnlMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupSignal)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupSignal.Panel)).BeginInit();
            this.groupSignal.Panel.SuspendLayout();
            this.groupSignal.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboPortCom)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboSmsStatus)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBaudrate)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.cboEnumScale);
            this.pnlMain.Controls.Add(this.chkHideBody);
            this.pnlMain.Controls.Add(this.chkHideSender);
            this.pnlMain.Controls.Add(this.chkHideImage);
            this.pnlMain.Controls.Add(this.chkPollingMode);
            this.pnlMain.Controls.Add(this.cboEnumAnchor);
            this.pnlMain.Controls.Add(this.cmdAvatar);
            this.pnlMain.Controls.Add(this.lblTitle);
            this.pnlMain.Controls.Add(this.lblResult);
            this.pnlMain.Controls.Add(this.lblAttention);
            this.pnlMain.Controls.Add(this.cmdTest);
            this.pnlMain.Controls.Add(this.groupSignal);
            this.pnlMain.Controls.Add(this.cboPortCom);
            this.pnlMain.Controls.Add(this.chkHidePhoneNumber);
            this.pnlMain.Controls.Add(this.chkSmsDelete);
            this.pnlMain.Controls.Add(this.cboSmsStatus);
            this.pnlMain.Controls.Add(this.lblSmsStatus);
            this.pnlMain.Controls.Add(this.nudTimeout);
            this.pnlMain.Controls.Add(this.cboBaudrate);
            this.pnlMain.Controls.Add(this.lblTimeout);
            this.pnlMain.Controls.Add(this.lblBaudrate);
            this.pnlMain.Controls.Add(this.lblComPort);
            this.pnlMain.Controls.Add(this.txtName);
            this.pnlMain.Controls.Add(this.lblName);
            this.pnlMain.Controls.Add(this.chkMergeImages);
            this.pnlMain.Dock = DockStyle.Fill;
            this.pnlMain.Location = new System.Drawing.Point(0, 0);
            this.pnlMain.Name = "pnlMain";
            this.pnlMain.PanelBackStyle = PaletteBackStyle.PanelAlternate;
            this.pnlMain.Size = new System.Drawing.Size(550, 449);
            this.pnlMain.TabIndex = 0;
            // 
            // cboEnumScale
            // 
            this.cboEnumScale.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.cboEnumScale.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboEnumScale.DropDownWidth = 154;
            this.cboEnumScale.Location = new System.Drawing.Point(489, 252);
            this.cboEnumScale.Name = "cboEnumScale";
            this.cboEnumScale.Size = new System.Drawing.Size(47, 21);
            this.cboEnumScale.TabIndex = 65;
            // 
            // chkHideBody
            // 
            this.chkHideBody.LabelStyle = LabelStyle.TitlePanel;
            this.chkHideBody.Location = new System.Drawing.Point(343, 214);
            this.chkHideBody.Name = "chkHideBody";
            this.chkHideBody.Size = new System.Drawing.Size(116, 29);
            this.chkHideBody.TabIndex = 50;
            this.chkHideBody.Values.Text = "Hide body";
            // 
            // chkHideSender
            // 
            this.chkHideSender.LabelStyle = LabelStyle.TitlePanel;
            this.chkHideSender.Location = new System.Drawing.Point(172, 214);
            this.chkHideSender.Name = "chkHideSender";
            this.chkHideSender.Size = new System.Drawing.Size(130, 29);
            this.chkHideSender.TabIndex = 49;
            this.chkHideSender.Values.Text = "Hide sender";
            // 
            // chkHideImage
            // 
            this.chkHideImage.LabelStyle = LabelStyle.TitlePanel;
            this.chkHideImage.Location = new System.Drawing.Point(13, 214);
            this.chkHideImage.Name = "chkHideImage";
            this.chkHideImage.Size = new System.Drawing.Size(125, 29);
            this.chkHideImage.TabIndex = 48;
            this.chkHideImage.Values.Text = "Hide image";
            // 
            // chkPollingMode
            // 
            this.chkPollingMode.LabelStyle = LabelStyle.TitlePanel;
            this.chkPollingMode.Location = new System.Drawing.Point(437, 182);
            this.chkPollingMode.Name = "chkPollingMode";
            this.chkPollingMode.Size = new System.Drawing.Size(142, 29);
            this.chkPollingMode.TabIndex = 41;
            this.chkPollingMode.Values.Text = "Polling mode";
            // 
            // cboEnumAnchor
            // 
            this.cboEnumAnchor.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboEnumAnchor.DropDownWidth = 154;
            this.cboEnumAnchor.Location = new System.Drawing.Point(343, 252);
            this.cboEnumAnchor.Name = "cboEnumAnchor";
            this.cboEnumAnchor.Size = new System.Drawing.Size(143, 21);
            this.cboEnumAnchor.TabIndex = 40;
            // 
            // cmdAvatar
            // 
            this.cmdAvatar.Anchor = ((AnchorStyles)((AnchorStyles.Top | AnchorStyles.Right)));
            this.cmdAvatar.Location = new System.Drawing.Point(511, 39);
            this.cmdAvatar.Name = "cmdAvatar";
            this.cmdAvatar.Size = new System.Drawing.Size(25, 25);
            this.cmdAvatar.TabIndex = 31;
            this.cmdAvatar.Values.Text = "";
            this.cmdAvatar.Click += new EventHandler(this.cmdAvatar_Click);
            // 
            // lblTitle
            // 
            this.lblTitle.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.lblTitle.AutoSize = false;
            this.lblTitle.LabelStyle = LabelStyle.TitlePanel;
            this.lblTitle.Location = new System.Drawing.Point(3, 3);
            this.lblTitle.Name = "lblTitle";
            this.lblTitle.Size = new System.Drawing.Size(544, 29);
            this.lblTitle.StateCommon.Image.ImageH = PaletteRelativeAlign.Center;
            this.lblTitle.StateCommon.ShortText.TextH = PaletteRelativeAlign.Center;
            this.lblTitle.TabIndex = 29;
            this.lblTitle.Values.Text = "";
            // 
            // lblResult
            // 
            this.lblResult.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.lblResult.AutoSize = false;
            this.lblResult.LabelStyle = LabelStyle.TitlePanel;
            this.lblResult.Location = new System.Drawing.Point(3, 323);
            this.lblResult.Name = "lblResult";
            this.lblResult.Size = new System.Drawing.Size(544, 29);
            this.lblResult.StateCommon.ShortText.TextH = PaletteRelativeAlign.Center;
            this.lblResult.TabIndex = 28;
            this.lblResult.Values.Text = "";
            // 
            // lblAttention
            // 
            this.lblAttention.LabelStyle = LabelStyle.NormalPanel;
            this.lblAttention.Location = new System.Drawing.Point(13, 275);
            this.lblAttention.Name = "lblAttention";
            this.lblAttention.Size = new System.Drawing.Size(160, 20);
            this.lblAttention.TabIndex = 13;
            this.lblAttention.Values.Text = "* parameters are obligatory";
            // 
            // cmdTest
            // 
            this.cmdTest.Anchor = AnchorStyles.Bottom;
            this.cmdTest.Location = new System.Drawing.Point(212, 294);
            this.cmdTest.Name = "cmdTest";
            this.cmdTest.Size = new System.Drawing.Size(120, 25);
            this.cmdTest.StateCommon.Content.Image.ImageH = PaletteRelativeAlign.Near;
            this.cmdTest.TabIndex = 12;
            this.cmdTest.Values.Text = "TEST";
            this.cmdTest.Click += new EventHandler(this.cmdTest_Click);
            // 
            // groupSignal
            // 
            this.groupSignal.Anchor = AnchorStyles.Bottom;
            this.groupSignal.HeaderStylePrimary = HeaderStyle.Secondary;
            this.groupSignal.HeaderVisibleSecondary = false;
            this.groupSignal.Location = new System.Drawing.Point(147, 355);
            this.groupSignal.Name = "groupSignal";
            // 
            // groupSignal.Panel
            // 
            this.groupSignal.Panel.Controls.Add(this.lblCommInfo);
            this.groupSignal.Panel.Controls.Add(this.lblCommOpen);
            this.groupSignal.Panel.Controls.Add(this.signalBars);
            this.groupSignal.Size = new System.Drawing.Size(255, 89);
            this.groupSignal.TabIndex = 11;
            this.groupSignal.ValuesPrimary.Heading = "Check Signal";
            this.groupSignal.ValuesPrimary.Image = null;
            // 
            // lblCommInfo
            // 
            this.lblCommInfo.Location = new System.Drawing.Point(3, 29);
            this.lblCommInfo.Name = "lblCommInfo";
            this.lblCommInfo.Size = new System.Drawing.Size(63, 20);
            this.lblCommInfo.TabIndex = 12;
            this.lblCommInfo.Values.Text = "Operator:";
            // 
            // lblCommOpen
            // 
            this.lblCommOpen.Location = new System.Drawing.Point(3, 3);
            this.lblCommOpen.Name = "lblCommOpen";
            this.lblCommOpen.Size = new System.Drawing.Size(47, 20);
            this.lblCommOpen.TabIndex = 11;
            this.lblCommOpen.Values.Text = "Status:";
            // 
            // signalBars
            // 
            this.signalBars.ActiveBars = ((uint)(0u));
            this.signalBars.ActiveColorBars = Color.Lime;
            this.signalBars.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom)
                        | AnchorStyles.Right)));
            this.signalBars.BackColor = Color.Transparent;
            this.signalBars.BarsDirection = SignalDirection.LeftRight;
            this.signalBars.InactiveColorBars = Color.Gray;
            this.signalBars.Location = new System.Drawing.Point(159, 3);
            this.signalBars.Name = "signalBars";
            this.signalBars.Size = new System.Drawing.Size(91, 60);
            this.signalBars.TabIndex = 10;
            this.signalBars.TotalBars = ((uint)(10u));
            // 
            // cboPortCom
            // 
            this.cboPortCom.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.cboPortCom.ButtonSpecs.AddRange(new ButtonSpecAny[] {
            this.cmdRefresh});
            this.cboPortCom.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboPortCom.DropDownWidth = 299;
            this.cboPortCom.Location = new System.Drawing.Point(179, 68);
            this.cboPortCom.Name = "cboPortCom";
            this.cboPortCom.Size = new System.Drawing.Size(357, 21);
            this.cboPortCom.TabIndex = 1;
            // 
            // cmdRefresh
            // 
            this.cmdRefresh.Image = Properties.Resources.refresh;
            this.cmdRefresh.UniqueName = "A7AA6CC6DAC145012499E6C90D444683";
            this.cmdRefresh.Click += new EventHandler(this.cmdRefresh_Click);
            // 
            // chkHidePhoneNumber
            // 
            this.chkHidePhoneNumber.LabelStyle = LabelStyle.TitlePanel;
            this.chkHidePhoneNumber.Location = new System.Drawing.Point(231, 182);
            this.chkHidePhoneNumber.Name = "chkHidePhoneNumber";
            this.chkHidePhoneNumber.Size = new System.Drawing.Size(200, 29);
            this.chkHidePhoneNumber.TabIndex = 6;
            this.chkHidePhoneNumber.Values.Text = "Hide phone number";
            // 
            // chkSmsDelete
            // 
            this.chkSmsDelete.LabelStyle = LabelStyle.TitlePanel;
            this.chkSmsDelete.Location = new System.Drawing.Point(13, 182);
            this.chkSmsDelete.Name = "chkSmsDelete";
            this.chkSmsDelete.Size = new System.Drawing.Size(212, 29);
            this.chkSmsDelete.TabIndex = 5;
            this.chkSmsDelete.Values.Text = "Delete SMS from SIM";
            // 
            // cboSmsStatus
            // 
            this.cboSmsStatus.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.cboSmsStatus.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboSmsStatus.DropDownWidth = 299;
            this.cboSmsStatus.Location = new System.Drawing.Point(179, 155);
            this.cboSmsStatus.Name = "cboSmsStatus";
            this.cboSmsStatus.Size = new System.Drawing.Size(357, 21);
            this.cboSmsStatus.TabIndex = 4;
            // 
            // lblSmsStatus
            // 
            this.lblSmsStatus.LabelStyle = LabelStyle.TitlePanel;
            this.lblSmsStatus.Location = new System.Drawing.Point(13, 150);
            this.lblSmsStatus.Name = "lblSmsStatus";
            this.lblSmsStatus.Size = new System.Drawing.Size(79, 29);
            this.lblSmsStatus.TabIndex = 9;
            this.lblSmsStatus.Values.ExtraText = "*";
            this.lblSmsStatus.Values.Text = "Status";
            // 
            // nudTimeout
            // 
            this.nudTimeout.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.nudTimeout.Increment = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudTimeout.Location = new System.Drawing.Point(179, 125);
            this.nudTimeout.Maximum = new decimal(new int[] {
            5000,
            0,
            0,
            0});
            this.nudTimeout.Minimum = new decimal(new int[] {
            100,
            0,
            0,
            0});
            this.nudTimeout.Name = "nudTimeout";
            this.nudTimeout.Size = new System.Drawing.Size(357, 22);
            this.nudTimeout.TabIndex = 3;
            this.nudTimeout.Value = new decimal(new int[] {
            100,
            0,
            0,
            0});
            // 
            // cboBaudrate
            // 
            this.cboBaudrate.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.cboBaudrate.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboBaudrate.DropDownWidth = 154;
            this.cboBaudrate.Location = new System.Drawing.Point(179, 96);
            this.cboBaudrate.Name = "cboBaudrate";
            this.cboBaudrate.Size = new System.Drawing.Size(357, 21);
            this.cboBaudrate.TabIndex = 2;
            // 
            // lblTimeout
            // 
            this.lblTimeout.LabelStyle = LabelStyle.TitlePanel;
            this.lblTimeout.Location = new System.Drawing.Point(13, 122);
            this.lblTimeout.Name = "lblTimeout";
            this.lblTimeout.Size = new System.Drawing.Size(160, 29);
            this.lblTimeout.TabIndex = 6;
            this.lblTimeout.Values.Text = "Timeout seconds";
            // 
            // lblBaudrate
            // 
            this.lblBaudrate.LabelStyle = LabelStyle.TitlePanel;
            this.lblBaudrate.Location = new System.Drawing.Point(13, 94);
            this.lblBaudrate.Name = "lblBaudrate";
            this.lblBaudrate.Size = new System.Drawing.Size(104, 29);
            this.lblBaudrate.TabIndex = 4;
            this.lblBaudrate.Values.ExtraText = "*";
            this.lblBaudrate.Values.Text = "Baudrate";
            // 
            // lblComPort
            // 
            this.lblComPort.LabelStyle = LabelStyle.TitlePanel;
            this.lblComPort.Location = new System.Drawing.Point(13, 66);
            this.lblComPort.Name = "lblComPort";
            this.lblComPort.Size = new System.Drawing.Size(62, 29);
            this.lblComPort.TabIndex = 2;
            this.lblComPort.Values.ExtraText = "*";
            this.lblComPort.Values.Text = "Port";
            // 
            // txtName
            // 
            this.txtName.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.txtName.Location = new System.Drawing.Point(179, 41);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(326, 20);
            this.txtName.TabIndex = 0;
            // 
            // lblName
            // 
            this.lblName.LabelStyle = LabelStyle.TitlePanel;
            this.lblName.Location = new System.Drawing.Point(13, 38);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(140, 29);
            this.lblName.TabIndex = 0;
            this.lblName.Values.ExtraText = "*";
            this.lblName.Values.Text = "Source Name";
            // 
            // chkMergeImages
            // 
            this.chkMergeImages.LabelStyle = LabelStyle.TitlePanel;
            this.chkMergeImages.Location = new System.Drawing.Point(13, 246);
            this.chkMergeImages.Name = "chkMergeImages";
            this.chkMergeImages.Size = new System.Drawing.Size(324, 29);
            this.chkMergeImages.TabIndex = 39;
            this.chkMergeImages.Values.Text = "Merge avatar with message image";
            // 
            // SmsPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.None;
            this.Controls.Add(this.pnlMain);
            this.Name = "SmsPanel";
            this.Size = new System.Drawing.Size(550, 449);
            ((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.groupSignal.Panel)).EndInit();
            this.groupSignal.Panel.ResumeLayout(false);
            this.groupSignal.Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.groupSignal)).EndInit();
            this.groupSignal.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.cboPortCom)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboSmsStatus)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboBaudrate)).EndInit();
            this.ResumeLayout(false);
        }
    }
}

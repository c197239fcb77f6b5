/*
 * Binds one WatchFolder source to a form of Krypton controls so a user can edit it and check it.
 * The constructor fills the combos before any source arrives, so SetPanel has items to select.
 * SetSource keeps the object in wf and copies its values into the controls through SetPanel.
 * GetSource copies the controls back into that same object through GetPanel and returns it, or
 * null if no WatchFolder was ever set. Test checks that a name and an existing, writable folder
 * were entered, and shows the outcome in lblResult.
 */
#region Using Directives
using System;
using System.Collections.Generic;
using System.IO;
using System.Security;
using System.Security.Permissions;
using System.Windows.Forms;

using ComponentFactory.Krypton.Toolkit;

using TelneRel;
using TelneRel.Logger;

using SocialHubLibrary;

using SHWatchFolder.Properties;

#endregion

namespace SHWatchFolder
{
	/// <summary>
	/// WatchFolder social panel
	/// </summary>
	public class WatchFolderPanel : UserControl, ISourcePanel
	{
		#region Private Fields
		/// <summary>
		/// The source being edited. It is null until SetSource gets a WatchFolder, and GetPanel
		/// writes straight into this object rather than into a new one.
		/// </summary>
		private WatchFolder wf;
		private KryptonPanel pnlMain;
		private KryptonNumericUpDown nudInterval;
		private KryptonLabel lblInterval;
		private KryptonLabel lblFolderFilter;
		private KryptonTextBox txtFolder;
		private KryptonLabel lblFolder;
		private KryptonTextBox txtName;
		private KryptonLabel lblName;
		private KryptonComboBox cboFolderOption;
		private KryptonLabel lblFolderOption;
		private ButtonSpecAny cmdFolderPath;
		private KryptonComboBox cboFolderFilter;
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
		private System.ComponentModel.IContainer components = null;
		#endregion

		#region Constructor
		/// <summary>
		/// Default constructor.
		/// </summary>
		public WatchFolderPanel()
		{
			// Initialize componenet			
			InitializeComponent();

			// Initialize language
			InitializeLanguage();
			// Must follow InitializeComponent and come before any SetSource call, because SetPanel
			// selects existing items by their text or by their tag.
			FillCombos();
		}

		/// <summary>
		/// Initialize language.
		/// </summary>
		private void InitializeLanguage()
		{

			// Each Push pairs a text key with a setter that writes Translator.T of its argument
			// into one control, so the control shows the translated key.
			Translator.Instance.Push((x) => lblFolderOption.Values.Text = Translator.Instance.T(x), "Options");
			Translator.Instance.Push((x) => lblInterval.Values.Text = Translator.Instance.T(x), "Refresh seconds");
			Translator.Instance.Push((x) => lblFolderFilter.Values.Text = Translator.Instance.T(x), "Filter");
			Translator.Instance.Push((x) => lblFolder.Values.Text = Translator.Instance.T(x), "Folder");
			Translator.Instance.Push((x) => lblName.Values.Text = Translator.Instance.T(x), "Source Name");
			Translator.Instance.Push((x) => lblAttention.Values.Text = Translator.Instance.T(x), "* parameters are obligatory");
			Translator.Instance.Push((x) => cmdTest.Text = Translator.Instance.T(x), "Test");
			Translator.Instance.Push((x) => chkMergeImages.Text = Translator.Instance.T(x), "Merge avatar with message image");
			Translator.Instance.Push((x) => chkHideImage.Text = Translator.Instance.T(x), "Hide image");
			Translator.Instance.Push((x) => chkHideSender.Text = Translator.Instance.T(x), "Hide sender");
			Translator.Instance.Push((x) => chkHideBody.Text = Translator.Instance.T(x), "Hide body");
		}

		#endregion

		#region Public Methods
		/// <summary>
		/// Sets the plugin source to edit.
		/// </summary>
		/// <param name="source">Social source.</param>
		public void SetSource(ISource source)
		{
			// Sets the current source
			this.wf = source as WatchFolder;

			// If current source is null, return
			if (this.wf == null) return;

			// Sets all values
			SetPanel();
		}

		/// <summary>
		/// Gets the plugin source.
		/// </summary>
		/// <returns>The social source.</returns>
		public ISource GetSource()
		{
			// Gets all values
			GetPanel();

			// Returns the source
			return wf;
		}

		/// <summary>
		/// Test source settings.
		/// </summary>
		/// <returns>True if settings are ok, otherwuse false.</returns>
		public bool Test()
		{
			// Test can be reached from a non-UI thread, so it re-runs itself on the UI thread
			// through Invoke; any exception from that call becomes false.
			if (this.InvokeRequired)
			{
				try { return (bool)Invoke(new TestCallback(this.Test)); }
				catch { return false; }
			}
			else // UI Method
			{
				// Intialialize
				lblResult.Text = string.Empty;
				// ret stays false on every early return, and lblResult holds the reason for the
				// failure.
				bool ret = false;
				if (wf == null)
				{
					lblResult.Text = Translator.Instance.T("The social source is null or empty.");
					return ret;
				}

				// Control name
				if (string.IsNullOrEmpty(txtName.Text))
				{
					txtName.Focus();
					lblResult.Text = Translator.Instance.T("The social source name is required.");
					return ret;
				}

				// Control folder
				if (string.IsNullOrEmpty(txtFolder.Text))
				{
					txtFolder.Focus();
					lblResult.Text = Translator.Instance.T("The folder is required.");
					return ret;
				}

				// An exception here, such as one from a malformed path in DirectoryInfo, gives
				// false; lblResult keeps any text already set, which is empty if the throw came
				// first.
				try
				{
					// Custom permission
					DirectoryInfo info = new DirectoryInfo(txtFolder.Text);
					ret = info.Exists;
					if (!ret)
					{
						txtFolder.Focus();
						lblResult.Text = Translator.Instance.T("The folder doesn't exist.");
						return ret;
					}
					// Builds a set holding only write access to this folder. The test passes only
					// if that set is within the current AppDomain's grant and a file can be created.
					PermissionSet ps = new PermissionSet(PermissionState.None);
					FileIOPermission pr = new FileIOPermission(FileIOPermissionAccess.Write, info.FullName);
					ps.AddPermission(pr);

					// Control if write all is necessary
					if (ps.IsSubsetOf(AppDomain.CurrentDomain.PermissionSet) && PluginSingleton.CanWriteToFolder(info.FullName))
					{
						// Reached only when the AppDomain grant covers write access and
						// PluginSingleton.CanWriteToFolder also agrees.
						ret = true;
						lblResult.Text = Translator.Instance.T("Test connection successfully.");
					}
					else
					{
						ret = false;
						lblResult.Text = Translator.Instance.T("The folder is not writable.");
					}

					// Clean
					pr = null;
					ps = null;
					info = null;
				}
				catch
				{
					ret = false;
				}

				// Return
				return ret;
			}
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Fill combo.
		/// </summary>
		private void FillCombos()
		{
			// The enum combos hold description strings. SetPanel selects them with
			// EnumDescription.GetDescription, and GetPanel maps them back with
			// EnumDescription.GetValue.
			EnumDescription.FillEnumCombo(ref cboFolderOption, typeof(SearchOption), true);

			// Patterns are joined with a pipe, and each item's Tag holds the string that is stored
			// in FolderPathSearchPattern. For example, the A/V item's tag is the audio string,
			// then a pipe, then the video string.
			string audio = "*.mp3|*.mp2|*.wav|*.aac|*.ogg";
			string video = "*.mp4|*.mpg|*.mpeg";
			cboFolderFilter.Items.Clear();
			cboFolderFilter.Items.Add(CreateItemExtension("File TXT (*.txt)", "*.txt"));
			cboFolderFilter.Items.Add(CreateItemExtension("File LOG (*.log)", "*.log"));
			cboFolderFilter.Items.Add(CreateItemExtension("Audio files (" + audio + ")", audio));
			cboFolderFilter.Items.Add(CreateItemExtension("Video files (" + video + ")", video));
			cboFolderFilter.Items.Add(CreateItemExtension("A/V files (" + audio + "|" + video + ")", audio + "|" + video));
			// The default is the *.txt item, so a new source gets a non-empty pattern unless the
			// user picks another one.
			cboFolderFilter.SelectedIndex = 0;

			EnumDescription.FillEnumCombo(ref cboEnumAnchor, typeof(Anchor), true);
			// Guarded so that an enum with no entries does not make setting index 0 fail.
			if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedIndex = 0;

			EnumDescription.FillEnumCombo(ref cboEnumScale, typeof(ImageScale), true);
			if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedIndex = 0;
		}

		/// <summary>
		/// Sets all values in panel from source.
		/// </summary>
		private void SetPanel()
		{
			if (wf == null) return;

			lblTitle.Text = wf.GetKey();
			lblTitle.Values.Image = Resources.folder;
			// The button shows only a 16x16 copy of the avatar; wf.Avatar itself is left as it is.
			cmdAvatar.Values.Image = PluginSingleton.ResizetAvatar(wf.Avatar, 16, 16);

			txtName.Text = wf.Name;
			if (cboFolderOption.Items.Count > 0) cboFolderOption.SelectedItem = EnumDescription.GetDescription(wf.FolderPathSearchOption);
			txtFolder.Text = wf.FolderPath;
			// The designer limits nudInterval to between 1 and 86400, with steps of 100.
			nudInterval.Value = wf.Interval;

			// If the stored pattern equals no tag, GetItemExtension returns null. Saving again
			// then stores an empty string, because GetSelectedItemExtensionTag returns an empty
			// string when nothing is selected.
			cboFolderFilter.SelectedItem = GetItemExtension(wf.FolderPathSearchPattern);

			chkMergeImages.Checked = wf.MergeAvatar;
			chkHideImage.Checked = wf.HideImage;
			chkHideSender.Checked = wf.HideSender;
			chkHideBody.Checked = wf.HideBody;
			if (cboEnumAnchor.Items.Count > 0) cboEnumAnchor.SelectedItem = EnumDescription.GetDescription(wf.MergeAvatarPosition);
			if (cboEnumScale.Items.Count > 0) cboEnumScale.SelectedItem = EnumDescription.GetDescription(wf.MergeAvatarScale);
		}

		/// <summary>
		/// Gets all values in panel from source.
		/// </summary>
		private void GetPanel()
		{
			if (wf == null) return;

			wf.Name = txtName.Text;
			// When no option is selected, the source keeps its previous SearchOption instead of
			// getting a default one.
			if (cboFolderOption.SelectedItem != null) wf.FolderPathSearchOption = (SearchOption)EnumDescription.GetValue(typeof(SearchOption), Convert.ToString(cboFolderOption.SelectedItem));
			wf.FolderPath = txtFolder.Text;
			// The cast cannot overflow, because the control's range of 1 to 86400 fits in an int.
			wf.Interval = (int)nudInterval.Value;
			wf.FolderPathSearchPattern = GetSelectedItemExtensionTag();

			wf.MergeAvatar = chkMergeImages.Checked;
			wf.HideImage = chkHideImage.Checked;
			wf.HideSender = chkHideSender.Checked;
			wf.HideBody = chkHideBody.Checked;
			if (cboEnumAnchor.SelectedItem != null) wf.MergeAvatarPosition = (Anchor)EnumDescription.GetValue(typeof(Anchor), Convert.ToString(cboEnumAnchor.SelectedItem));
			if (cboEnumScale.SelectedItem != null) wf.MergeAvatarScale = (ImageScale)EnumDescription.GetValue(typeof(ImageScale), Convert.ToString(cboEnumScale.SelectedItem));
		}

		/// <summary>
		/// On button avatar click event.
		/// </summary>
		private void cmdAvatar_Click(object sender, EventArgs e)
		{
			if (cmdAvatar == null) return;

			using (OpenFileDialog od = new OpenFileDialog())
			{
				// Each entry is a label followed by a pattern list, all separated by pipes; the
				// first entry joins the extensions of every type listed after it.
				od.Filter = "All image files (*.*)|*.TGA;*.SWF;*.BMP;*.JPG;*.JPEG;*.GIF;*.PNG; *.TIFF;*.TIF;*.ICO;*.WMF;*.EMF;*.EXIF" +
										"|Tga files (*.tga)|*.TGA" +
										"|Flash Swf files (*.swf)|*.SWF" +
										"|Bitmap files (*.bmp)|*.BMP" +
										"|Jpeg files (*.jpg)|*.JPG;*.JPEG" +
										"|Gif files (*.gif)|*.GIF" +
										"|Png files (*.png)|*.PNG" +
										"|Tiff files (*.tiff;*.tif)|*.TIFF;*.TIF" +
										"|Ico files (*.ico)|*.ICO" +
										"|Wmf files (*.wmf)|*.WMF" +
										"|Emf files (*.emf)|*.EMF" +
										"|Exif files (*.exif)|*.EXIF";
				od.FilterIndex = 0;
				if (od.ShowDialog() == DialogResult.OK)
				{
					if (!string.IsNullOrEmpty(od.FileName))
					{
						// The source gets the full image from GetAvatar, while the button gets a
						// 16x16 copy. If wf is null, only the button image changes.
						if (wf != null) wf.Avatar = PluginSingleton.GetAvatar(od.FileName);
						cmdAvatar.Values.Image = PluginSingleton.GetAvatar(od.FileName, 16, 16);
					}
				}
			}
		}

		/// <summary>
		/// On button folder path click event.
		/// </summary>
		private void cmdFolderPath_Click(object sender, EventArgs e)
		{
			using (FolderBrowserDialog fbd = new FolderBrowserDialog())
			{
				fbd.SelectedPath = txtFolder.Text;
				// Cancelling the dialog leaves the text unchanged; the current text is the
				// dialog's starting folder.
				if (fbd.ShowDialog() == DialogResult.OK) txtFolder.Text = fbd.SelectedPath;
			}
		}

		/// <summary>
		/// On test button click event.
		/// </summary>
		private void cmdTest_Click(object sender, EventArgs e)
		{
			// The failure reason is already shown in lblResult by Test; this call only logs a
			// warning with the control's name.
			if (!Test()) LoggerFactory.Instance.AddLog(new STRUCT_Log(DateTime.Now, ENUM_LogType.WARNING, this.Name + " test connection failed."));
		}

		/// <summary>
		/// Creates the combo with filter extensions.
		/// </summary>
		/// <param name="shortText">The text to show.</param>
		/// <param name="tag">The value.</param>
		/// <returns>The combo item.</returns>
		private KryptonListItem CreateItemExtension(string shortText, string tag)
		{
			KryptonListItem item = null;
			item = new KryptonListItem();
			item.ShortText = shortText;
			item.Tag = tag;

			return item;
		}

		/// <summary>
		/// Gets the item video extension from item.
		/// </summary>
		/// <param name="pattern">The extension to search.</param>
		/// <returns>The combo item.</returns>
		private object GetItemExtension(string pattern)
		{
			// Returns the first item whose tag equals the pattern and skips items without a tag.
			// string.Compare here is case-sensitive, so "*.TXT" does not match the "*.txt" tag.
			foreach (KryptonListItem item in cboFolderFilter.Items)
			{
				if ((item == null) || (item.Tag == null)) continue;

				string t = item.Tag.ToString();
				if (string.Compare(t, pattern) != 0) continue;
				return item;
			}
			return null;
		}

		/// <summary>
		/// Gets the video extension from selected extension combo.
		/// </summary>
		/// <returns>The selected extension pattern.</returns>
		private string GetSelectedItemExtensionTag()
		{
			// The cast relies on FillCombos having added only KryptonListItem objects.
			if (cboFolderFilter.SelectedItem == null) return "";

			KryptonListItem item = (KryptonListItem)cboFolderFilter.SelectedItem;
			if (item.Tag == null) return "";

			return item.Tag.ToString();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			// Releases the designer's components container when it exists, then lets the base
			// class dispose the child controls.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		#endregion

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support.
		/// </summary>
		private void InitializeComponent()
		{
			this.pnlMain = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
			this.cboEnumScale = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
			this.chkHideBody = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
			this.chkHideSender = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
			this.chkHideImage = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
			this.cboEnumAnchor = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
			this.cmdAvatar = new ComponentFactory.Krypton.Toolkit.KryptonButton();
			this.lblTitle = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
			this.lblResult = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
			this.lblAttention = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
			this.cmdTest = new ComponentFactory.Krypton.Toolkit.KryptonButton();
			this.cboFolderFilter = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
			this.cboFolderOption = new ComponentFactory.Krypton.Toolkit.KryptonComboBox();
			this.lblFolderOption = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
			this.nudInterval = new ComponentFactory.Krypton.Toolkit.KryptonNumericUpDown();
			this.lblInterval = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
			this.lblFolderFilter = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
			this.txtFolder = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
			this.cmdFolderPath = new ComponentFactory.Krypton.Toolkit.ButtonSpecAny();
			this.lblFolder = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
			this.txtName = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
			this.lblName = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
			this.chkMergeImages = new ComponentFactory.Krypton.Toolkit.KryptonCheckBox();
			((System.ComponentModel.ISupportInitialize)(this.pnlMain)).BeginInit();
			this.pnlMain.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboFolderFilter)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.cboFolderOption)).BeginInit();
			this.SuspendLayout();
			// 
			// pnlMain
			// 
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
			this.pnlMain.Controls.Add(this.cboFolderFilter);
			this.pnlMain.Controls.Add(this.cboFolderOption);
			this.pnlMain.Controls.Add(this.lblFolderOption);
			this.pnlMain.Controls.Add(this.nudInterval);
			this.pnlMain.Controls.Add(this.lblInterval);
			this.pnlMain.Controls.Add(this.lblFolderFilter);
			this.pnlMain.Controls.Add(this.txtFolder);
			this.pnlMain.Controls.Add(this.lblFolder);
			this.pnlMain.Controls.Add(this.txtName);
			this.pnlMain.Controls.Add(this.lblName);
			this.pnlMain.Controls.Add(this.chkMergeImages);
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Location = new System.Drawing.Point(0, 0);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.PanelBackStyle = ComponentFactory.Krypton.Toolkit.PaletteBackStyle.PanelAlternate;
			this.pnlMain.Size = new System.Drawing.Size(550, 319);
			this.pnlMain.TabIndex = 0;
			// 
			// cboEnumScale
			// 
			this.cboEnumScale.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.cboEnumScale.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboEnumScale.DropDownWidth = 154;
			this.cboEnumScale.Location = new System.Drawing.Point(489, 222);
			this.cboEnumScale.Name = "cboEnumScale";
			this.cboEnumScale.Size = new System.Drawing.Size(47, 21);
			this.cboEnumScale.TabIndex = 68;
			// 
			// chkHideBody
			// 
			this.chkHideBody.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.chkHideBody.Location = new System.Drawing.Point(343, 184);
			this.chkHideBody.Name = "chkHideBody";
			this.chkHideBody.Size = new System.Drawing.Size(116, 29);
			this.chkHideBody.TabIndex = 50;
			this.chkHideBody.Values.Text = "Hide body";
			// 
			// chkHideSender
			// 
			this.chkHideSender.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.chkHideSender.Location = new System.Drawing.Point(172, 184);
			this.chkHideSender.Name = "chkHideSender";
			this.chkHideSender.Size = new System.Drawing.Size(130, 29);
			this.chkHideSender.TabIndex = 49;
			this.chkHideSender.Values.Text = "Hide sender";
			// 
			// chkHideImage
			// 
			this.chkHideImage.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.chkHideImage.Location = new System.Drawing.Point(13, 184);
			this.chkHideImage.Name = "chkHideImage";
			this.chkHideImage.Size = new System.Drawing.Size(125, 29);
			this.chkHideImage.TabIndex = 48;
			this.chkHideImage.Values.Text = "Hide image";
			// 
			// cboEnumAnchor
			// 
			this.cboEnumAnchor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboEnumAnchor.DropDownWidth = 154;
			this.cboEnumAnchor.Location = new System.Drawing.Point(343, 222);
			this.cboEnumAnchor.Name = "cboEnumAnchor";
			this.cboEnumAnchor.Size = new System.Drawing.Size(143, 21);
			this.cboEnumAnchor.TabIndex = 41;
			// 
			// cmdAvatar
			// 
			this.cmdAvatar.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.cmdAvatar.Location = new System.Drawing.Point(511, 38);
			this.cmdAvatar.Name = "cmdAvatar";
			this.cmdAvatar.Size = new System.Drawing.Size(25, 25);
			this.cmdAvatar.TabIndex = 31;
			this.cmdAvatar.Values.Text = "";
			this.cmdAvatar.Click += new System.EventHandler(this.cmdAvatar_Click);
			// 
			// lblTitle
			// 
			this.lblTitle.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lblTitle.AutoSize = false;
			this.lblTitle.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.lblTitle.Location = new System.Drawing.Point(3, 3);
			this.lblTitle.Name = "lblTitle";
			this.lblTitle.Size = new System.Drawing.Size(544, 29);
			this.lblTitle.StateCommon.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
			this.lblTitle.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
			this.lblTitle.TabIndex = 29;
			this.lblTitle.Values.Text = "";
			// 
			// lblResult
			// 
			this.lblResult.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.lblResult.AutoSize = false;
			this.lblResult.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.lblResult.Location = new System.Drawing.Point(3, 287);
			this.lblResult.Name = "lblResult";
			this.lblResult.Size = new System.Drawing.Size(544, 29);
			this.lblResult.StateCommon.ShortText.TextH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Center;
			this.lblResult.TabIndex = 28;
			this.lblResult.Values.Text = "";
			// 
			// lblAttention
			// 
			this.lblAttention.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.NormalPanel;
			this.lblAttention.Location = new System.Drawing.Point(13, 247);
			this.lblAttention.Name = "lblAttention";
			this.lblAttention.Size = new System.Drawing.Size(160, 20);
			this.lblAttention.TabIndex = 14;
			this.lblAttention.Values.Text = "* parameters are obligatory";
			// 
			// cmdTest
			// 
			this.cmdTest.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
			this.cmdTest.Location = new System.Drawing.Point(215, 261);
			this.cmdTest.Name = "cmdTest";
			this.cmdTest.Size = new System.Drawing.Size(120, 25);
			this.cmdTest.StateCommon.Content.Image.ImageH = ComponentFactory.Krypton.Toolkit.PaletteRelativeAlign.Near;
			this.cmdTest.TabIndex = 13;
			this.cmdTest.Values.Text = "TEST";
			this.cmdTest.Click += new System.EventHandler(this.cmdTest_Click);
			// 
			// cboFolderFilter
			// 
			this.cboFolderFilter.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.cboFolderFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboFolderFilter.DropDownWidth = 299;
			this.cboFolderFilter.Location = new System.Drawing.Point(172, 97);
			this.cboFolderFilter.Name = "cboFolderFilter";
			this.cboFolderFilter.Size = new System.Drawing.Size(364, 21);
			this.cboFolderFilter.TabIndex = 2;
			// 
			// cboFolderOption
			// 
			this.cboFolderOption.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.cboFolderOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboFolderOption.DropDownWidth = 299;
			this.cboFolderOption.Location = new System.Drawing.Point(172, 155);
			this.cboFolderOption.Name = "cboFolderOption";
			this.cboFolderOption.Size = new System.Drawing.Size(364, 21);
			this.cboFolderOption.TabIndex = 4;
			// 
			// lblFolderOption
			// 
			this.lblFolderOption.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.lblFolderOption.Location = new System.Drawing.Point(13, 150);
			this.lblFolderOption.Name = "lblFolderOption";
			this.lblFolderOption.Size = new System.Drawing.Size(93, 29);
			this.lblFolderOption.TabIndex = 9;
			this.lblFolderOption.Values.ExtraText = "*";
			this.lblFolderOption.Values.Text = "Options";
			// 
			// nudInterval
			// 
			this.nudInterval.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.nudInterval.Increment = new decimal(new int[] { 100, 0, 0, 0 });
			this.nudInterval.Location = new System.Drawing.Point(172, 125);
			this.nudInterval.Maximum = new decimal(new int[] { 86400, 0, 0, 0 });
			this.nudInterval.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
			this.nudInterval.Name = "nudInterval";
			this.nudInterval.Size = new System.Drawing.Size(363, 22);
			this.nudInterval.TabIndex = 3;
			this.nudInterval.Value = new decimal(new int[] { 1, 0, 0, 0 });
			// 
			// lblInterval
			// 
			this.lblInterval.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.lblInterval.Location = new System.Drawing.Point(13, 122);
			this.lblInterval.Name = "lblInterval";
			this.lblInterval.Size = new System.Drawing.Size(153, 29);
			this.lblInterval.TabIndex = 6;
			this.lblInterval.Values.Text = "Refresh seconds";
			// 
			// lblFolderFilter
			// 
			this.lblFolderFilter.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.lblFolderFilter.Location = new System.Drawing.Point(13, 94);
			this.lblFolderFilter.Name = "lblFolderFilter";
			this.lblFolderFilter.Size = new System.Drawing.Size(69, 29);
			this.lblFolderFilter.TabIndex = 4;
			this.lblFolderFilter.Values.ExtraText = "*";
			this.lblFolderFilter.Values.Text = "Filter";
			// 
			// txtFolder
			// 
			this.txtFolder.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.txtFolder.ButtonSpecs.AddRange(new ComponentFactory.Krypton.Toolkit.ButtonSpecAny[] { this.cmdFolderPath });
			this.txtFolder.Location = new System.Drawing.Point(172, 69);
			this.txtFolder.Name = "txtFolder";
			this.txtFolder.Size = new System.Drawing.Size(364, 20);
			this.txtFolder.TabIndex = 1;
			// 
			// cmdFolderPath
			// 
			this.cmdFolderPath.Style = ComponentFactory.Krypton.Toolkit.PaletteButtonStyle.LowProfile;
			this.cmdFolderPath.Type = ComponentFactory.Krypton.Toolkit.PaletteButtonSpecStyle.FormRestore;
			this.cmdFolderPath.UniqueName = "5B7B910A335A4DAA10ACCD33E78C0C1E";
			this.cmdFolderPath.Click += new System.EventHandler(this.cmdFolderPath_Click);
			// 
			// lblFolder
			// 
			this.lblFolder.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.lblFolder.Location = new System.Drawing.Point(13, 66);
			this.lblFolder.Name = "lblFolder";
			this.lblFolder.Size = new System.Drawing.Size(80, 29);
			this.lblFolder.TabIndex = 2;
			this.lblFolder.Values.ExtraText = "*";
			this.lblFolder.Values.Text = "Folder";
			// 
			// txtName
			// 
			this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.txtName.Location = new System.Drawing.Point(172, 41);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(333, 20);
			this.txtName.TabIndex = 0;
			// 
			// lblName
			// 
			this.lblName.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.lblName.Location = new System.Drawing.Point(13, 38);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(140, 29);
			this.lblName.TabIndex = 0;
			this.lblName.Values.ExtraText = "*";
			this.lblName.Values.Text = "Source Name";
			// 
			// chkMergeImages
			// 
			this.chkMergeImages.LabelStyle = ComponentFactory.Krypton.Toolkit.LabelStyle.TitlePanel;
			this.chkMergeImages.Location = new System.Drawing.Point(13, 216);
			this.chkMergeImages.Name = "chkMergeImages";
			this.chkMergeImages.Size = new System.Drawing.Size(324, 29);
			this.chkMergeImages.TabIndex = 37;
			this.chkMergeImages.Values.Text = "Merge avatar with message image";
			// 
			// WatchFolderPanel
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.Controls.Add(this.pnlMain);
			this.Name = "WatchFolderPanel";
			this.Size = new System.Drawing.Size(550, 319);
			((System.ComponentModel.ISupportInitialize)(this.pnlMain)).EndInit();
			this.pnlMain.ResumeLayout(false);
			this.pnlMain.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.cboEnumScale)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboEnumAnchor)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboFolderFilter)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.cboFolderOption)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion

		#region Delegates

		/// <summary>
		/// Has the same signature as Test, so Invoke can call Test again on the UI thread.
		/// </summary>
		private delegate bool TestCallback();
		#endregion
	}
}

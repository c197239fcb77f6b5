/*
 * Wraps the Win32 common file dialog: the property setters fill an OPENFILENAME structure, copying
 * strings into unmanaged co-task memory, and Show or ShowDialog passes it to GetOpenFileName, or
 * GetSaveFileName in SaveFileDialog. The constructor allocates the file name, file title and
 * dialog template buffers that Dispose frees. A hook procedure places the Preview control inside
 * the dialog, splits the space between the file list and the preview on each resize or selection
 * change, and reports the selected path through SelectionChanged. After the dialog returns,
 * FileName and FileNames parse the file buffer.
 */
using System;
using System.IO;
using System.Text;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Windows.Forms;

using TelneRel.API;

namespace TelneRel.Forms
{
    public class OpenFileDialog : IDisposable
    {
        #region Constants
        /// <summary>
        /// Buffer capacity in characters; buffers are allocated at twice this in bytes because
        /// strings are UTF-16.
        /// </summary>
        private const int _MAX_PATH = 260;
        /// <summary>
        /// Dialog item id of the panel the hook resizes to make room for the preview.
        /// </summary>
        private const int _CONTENT_PANEL_ID = 1121;
        /// <summary>
        /// Extra pixels added to the panel's half-width.
        /// </summary>
        private const int _PANEL_GAP_FACTOR = 3;

        private const int _WM_SIZE = 0x0005;
        private const int _WM_NOTIFY = 0x004E;
        private const int _WM_INITDIALOG = 0x0110;
        /// <summary>
        /// Common-dialog notification codes read from the OFNOTIFY header in WM_NOTIFY.
        /// </summary>
        private const int _CDN_SELCHANGE = -602;
        private const int _CDN_FOLDERCHANGE = -603;
        /// <summary>
        /// Message that asks the dialog to copy the current selection's full path into a buffer.
        /// </summary>
        private const uint _CDM_GETFILEPATH = 1125;

        internal const int _OFN_OVERWRITEPROMPT = 0x2;
        internal const int _OFN_HIDEREADONLY = 0x4;
        internal const int _OFN_SHOWHELP = 0x10;
        internal const int _OFN_ENABLEHOOK = 0x20;
        internal const int _OFN_ENABLETEMPLATEHANDLE = 0x80;
        internal const int _OFN_ALLOWMULTISELECT = 0x200;
        internal const int _OFN_NONETWORKBUTTON = 0x20000;
        internal const int _OFN_EXPLORER = 0x80000;
        internal const int _OFN_NODEREFERENCELINKS = 0x100000;
        internal const int _OFN_ENABLESIZING = 0x800000;
        #endregion

        /// <summary>
        /// Unmanaged UTF-16 buffer the dialog reads the initial name from and writes results to;
        /// lpstrFile points here except while CalcFilenames walks it.
        /// </summary>
        private IntPtr _fileNameBuffer;
        private IntPtr _fileTitleBuffer;

        #region Variables
        internal API.API.OpenFileName _ofn;
        private IntPtr _ipTemplate;
        /// <summary>
        /// Count of '|'-separated parts in Filter, used by FilterIndex to bound the index.
        /// </summary>
        int iTotalExtensions;
        /// <summary>
        /// The Preview control; when null the hook leaves the dialog layout alone.
        /// </summary>
        Control _userControl;
        #endregion

        #region Delegates
        public delegate void SelectionChangedHandler(Control c, string path);

        /// <summary>
        /// Raised from the hook with the Preview control and the newly selected path, or an empty
        /// path when the folder changes.
        /// </summary>
        public event SelectionChangedHandler SelectionChanged;
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets if the open file dialog box should display a help button
        /// </summary>
        public bool ShowHelp
        {
            get
            {
                return _showHelp;
            }
            set
            {
                _showHelp = value;
                SetFlags();
            }
        }

        /// <summary>
        /// Gets or sets if the open file dialog box should display a read only button
        /// </summary>
        public bool ShowReadOnly
        {
            get
            {
                return _showReadOnly;
            }
            set
            {
                _showReadOnly = value;
                SetFlags();
            }
        }

        /// <summary>
        /// Gets or sets if to allow multiple files to be selected
        /// </summary>
        public bool MultiSelect
        {
            get
            {
                return _multiSelect;
            }
            set
            {
                _multiSelect = value;
                SetFlags();
            }
        }

        /// <summary>
        /// Gets or sets the filename(s)
        /// </summary>
        public string FileName
        {
            get
            {
                // Recomputed from the native buffer on every read, so it reflects what the dialog
                // wrote.
                CalcFilenames();
                return _filename;
            }
            set
            {
                _filename = value;
                if (String.IsNullOrEmpty(_filename)) _filename = String.Empty;
                UnicodeEncoding converter = new UnicodeEncoding();
                Byte[] fileBytes = converter.GetBytes(_filename);
                // Caps the copy at 259 characters (518 bytes) so the terminator fits in the
                // 520-byte buffer; C:\a.txt gives 16 bytes and a terminator at offset 16.
                int len = Math.Min(fileBytes.Length, (_MAX_PATH - 1) * 2);
                Marshal.Copy(fileBytes, 0, _fileNameBuffer, len);
                Marshal.WriteInt16(_fileNameBuffer, len, 0);
                converter = null;
                _ofn.lpstrFile = _fileNameBuffer;
            }
        }

        public string[] FileNames
        {
            get
            {
                CalcFilenames();
                return _filenames;
            }
            set
            {
                _filenames = value;

                // Writes the multi-select layout: directory, then each name, all null-terminated,
                // then one extra null. The first array entry only supplies the directory, and a
                // name that would overflow the 520-byte buffer ends the list.
                if (_filenames == null || _filenames.Length == 0) return;
                string directory = Path.GetDirectoryName(_filenames[0]);
                UnicodeEncoding converter = new UnicodeEncoding();
                Byte[] fileBytes = converter.GetBytes(directory);
                Marshal.Copy(fileBytes, 0, _fileNameBuffer, fileBytes.Length);
                Marshal.WriteInt16(_fileNameBuffer, fileBytes.Length, 0);
                // Next write offset in bytes: directory characters times two plus the two-byte
                // terminator, e.g. C:\d gives 4*2+2 = 10.
                int pos = (directory.Length * 2) + 2;
                for (int i = 1; i < _filenames.Length; i++)
                {
                    string s = Path.GetFileName(_filenames[i]);
                    fileBytes = converter.GetBytes(s);
                    if (pos + fileBytes.Length + 4 > _MAX_PATH * 2) break;
                    Marshal.Copy(fileBytes, 0, new IntPtr(_fileNameBuffer.ToInt64() + pos), fileBytes.Length);
                    Marshal.WriteInt16(_fileNameBuffer, pos + fileBytes.Length, 0);
                    pos += fileBytes.Length + 2;
                }
                Marshal.WriteInt16(_fileNameBuffer, pos, 0);
                converter = null;
                _ofn.lpstrFile = _fileNameBuffer;
            }
        }

        /// <summary>
        /// Gets or sets file filter
        /// </summary>
        public string Filter
        {
            get
            {
                return _filter;
            }
            set
            {
                _filter = value;
                iTotalExtensions = 0;

                if (String.IsNullOrEmpty(_filter)) _filter = String.Empty;

                // Counts names and patterns separately: Text|*.txt|All|*.* gives 4.
                iTotalExtensions = _filter.Split(new[] { "|" }, StringSplitOptions.None).Length;

                //replace the | chars with \0
                string fString = _filter.Replace('|', '\0');
                // The native filter list is null-separated and ends with two nulls, so one or two
                // are appended depending on whether the string already ended with '|'.
                if (fString.EndsWith("\0"))
                    fString += "\0";
                else
                    fString += "\0\0";

                _ofn.lpstrFilter = Marshal.StringToCoTaskMemUni(fString);
            }
        }

        /// <summary>
        /// Gets or sets selected filter index
        /// </summary>
        public int FilterIndex
        {
            get
            {
                // The native index is 1-based; the property is 0-based.
                return _ofn.nFilterIndex - 1;
            }
            set
            {
                if (value < 0) return;
                //multiply the value by 2, because its in pairs of 2
                if (iTotalExtensions <= 0) return;
                // Filter parts come in name/pattern pairs, so index n needs part 2n+1 to exist:
                // with 4 parts, index 1 gives 3 and is stored as 2, while index 2 gives 5 and is
                // ignored. An empty Filter still counts one part, so only index 0 passes; before
                // Filter is set the count is 0 and every value is ignored.
                int extInd = value * 2 + 1;
                if (extInd > iTotalExtensions) return;

                _ofn.nFilterIndex = value + 1;
            }
        }

        /// <summary>
        /// Gets or sets default extension to apply to files
        /// </summary>
        public string DefaultExt
        {
            get
            {
                return _defaultExt;
            }
            set
            {
                _defaultExt = value;
                if (String.IsNullOrEmpty(_defaultExt)) _defaultExt = String.Empty;

                _ofn.lpstrDefExt = Marshal.StringToCoTaskMemUni(_defaultExt);
            }
        }

        /// <summary>
        /// Gets or sets title
        /// </summary>
        public string Title
        {
            get
            {
                return _title;
            }
            set
            {
                _title = value;
                if (String.IsNullOrEmpty(_title)) _title = String.Empty;

                _ofn.lpstrTitle = Marshal.StringToCoTaskMemUni(_title);
            }
        }

        /// <summary>
        /// Gets or sets initial directory
        /// </summary>
        public string InitialDirectory
        {
            get
            {
                return _initialDirectory;
            }
            set
            {
                _initialDirectory = value;
                if (String.IsNullOrEmpty(_initialDirectory)) _initialDirectory = string.Empty;

                _ofn.lpstrInitialDir = Marshal.StringToCoTaskMemUni(_initialDirectory);
            }
        }

        /// <summary>
        /// Control shown beside the file list; the hook reparents it when the dialog initializes,
        /// so it is read at that point.
        /// </summary>
        public Control Preview
        {
            get
            {
                return _userControl;
            }
            set
            {
                _userControl = value;
            }
        }

        /// <summary>
        /// Gets or sets the tag
        /// </summary>
        public object Tag
        {
            get
            {
                return _tag;
            }
            set
            {
                _tag = value;
            }
        }
        #endregion

        #region Variables
        /// <summary>
        /// Flags SetFlags always applies: a resizable Explorer-style dialog with a hook and an
        /// in-memory template passed through hInstance.
        /// </summary>
        int flagStandard = _OFN_ENABLESIZING | _OFN_EXPLORER | _OFN_ENABLETEMPLATEHANDLE | _OFN_ENABLEHOOK;
        bool _showHelp = false;
        bool _showReadOnly = false;
        bool _multiSelect = false;
        protected string _filename = String.Empty;
        string[] _filenames = null;
        string _filter = String.Empty;
        string _defaultExt = String.Empty;
        string _title = String.Empty;
        object _tag;
        string _initialDirectory = String.Empty;
        #endregion

        #region Methods
        /// <summary>
        /// Open File Dialog Constructor
        /// </summary>
        public OpenFileDialog()
        {
	        // Allocate memory for the filename buffer
	        _fileNameBuffer = Marshal.AllocCoTaskMem(_MAX_PATH * 2);
            _fileTitleBuffer = Marshal.AllocCoTaskMem(_MAX_PATH * 2);
	        Byte[] fileBytes = new Byte[(_MAX_PATH * 2) + 2];
	        //set all to zeros
	        for (int i = 0; i < (_MAX_PATH*2)+2;i++)
	        {
		        fileBytes[i] = 0;
	        }
            // Zeroes both buffers so the dialog starts with an empty file name; the two extra
            // bytes in the array are not copied.
            Marshal.Copy(fileBytes, 0, _fileNameBuffer, _MAX_PATH * 2);
            Marshal.Copy(fileBytes, 0, _fileTitleBuffer, _MAX_PATH * 2);
			// Template and hook are set up here because ENABLETEMPLATEHANDLE and ENABLEHOOK are in
			// flagStandard, so the dialog expects both on every show.
			_ipTemplate = this.BuildDialogTemplate();

            _ofn.lStructSize = Marshal.SizeOf(_ofn);
            _ofn.lpstrFile = _fileNameBuffer;
            // Native capacities count characters, not bytes.
            _ofn.nMaxFile = _MAX_PATH;
            _ofn.lpstrFileTitle = _fileTitleBuffer;
            _ofn.nMaxFileTitle = _MAX_PATH;
            SetFlags();
            _ofn.hInstance = _ipTemplate;
            _ofn.lpfnHook = FileDialogHookProc;
        }

        /// <summary>
        /// Open File Dialog Destructor
        /// </summary>
        ~OpenFileDialog()
        {
            Dispose(false);
        }

        /// <summary>
        /// Displays the dialog box
        /// </summary>
        /// <returns>If it sucessfully opened/saved the file</returns>
        public bool Show()
        {
            return OpenFile();
        }

        /// <summary>
        /// Displays the dialog box
        /// </summary>
        public virtual DialogResult ShowDialog(IWin32Window hOwner)
        {
            if (hOwner != null) _ofn.hwndOwner = hOwner.Handle;
            // On non-NT platforms the declared size drops the structure's last 12 bytes.
            if (Environment.OSVersion.Platform != PlatformID.Win32NT)
            {
                _ofn.lStructSize -= 12;
            }
            if (!this.OpenFile())
                return DialogResult.Cancel;
            else
                return DialogResult.OK;
        }

        public virtual DialogResult ShowDialog()
        {
            return ShowDialog(null);
        }

        /// <summary>
        /// Allocates a default DlgTemplate in co-task memory for use as the hInstance template;
        /// Dispose frees it.
        /// </summary>
        private IntPtr BuildDialogTemplate()
        {
            API.API.DlgTemplate dlgTemplate = new API.API.DlgTemplate();

            IntPtr temp = Marshal.AllocCoTaskMem(Marshal.SizeOf(dlgTemplate));
            Marshal.StructureToPtr(dlgTemplate, temp, true);

            return temp;
        }

        /// <summary>
        /// Walks the native buffer as a list of null-terminated strings by moving lpstrFile
        /// forward, stops at the empty string that ends the list, then restores the pointer. A
        /// first entry that is an existing file or directory is kept; later entries are kept only
        /// if they exist inside the first. For C:\d, a.txt, b.txt the result is FileNames
        /// C:\d\a.txt and C:\d\b.txt, with FileName set to the first; a single entry is used as is.
        /// If nothing is kept, the previous values stay.
        /// </summary>
        protected virtual void CalcFilenames()
        {
            List<string> files = new List<string>();
            IntPtr pStart = _ofn.lpstrFile;
            long pIntPtrlFile = (long)_ofn.lpstrFile;

            for (string fileName = GetFilename(true); fileName.Length > 0; fileName = GetFilename(true))
            {
                try
                {
                    if (File.Exists(fileName) || (files.Count == 0 ? Directory.Exists(fileName) : File.Exists(Path.Combine(files[0], fileName)))) files.Add(fileName);
                }
                catch
                {
                    break;
                }
                // Advances past the string and its two-byte terminator: a.txt moves the pointer
                // 5*2+2 = 12 bytes.
                pIntPtrlFile += fileName.Length * 2 + 2; //plus 2 for the terminating null char
                _ofn.lpstrFile = (IntPtr)pIntPtrlFile;
            }

            _ofn.lpstrFile = pStart;

            if (files.Count == 0) return;
            if (files.Count == 1)
            {
                _filename = files[0];
                _filenames = files.ToArray();
            }
            else
            {
                string[] m_filenames = new string[files.Count - 1];
                for (int i = 0; i < m_filenames.Length; i++)
                {
                    m_filenames[i] = String.Concat(files[0], "\\", files[i + 1]);
                    if (i == 0) _filename = m_filenames[i];
                }
                _filenames = m_filenames;
            }

            files.Clear();
            files = null;
        }

        /// <summary>
        /// Reads the null-terminated string at the current lpstrFile; CalcFilenames moves that
        /// pointer to read each entry.
        /// </summary>
        protected string GetFilename(bool bUni)
        {
            if(bUni)
                return Marshal.PtrToStringUni(_ofn.lpstrFile);
            else
                return Marshal.PtrToStringAuto(_ofn.lpstrFile);
        }

        /// <summary>
        /// Opens the file dialog
        /// </summary>
        protected virtual bool OpenFile()
        {
            // A false result with error code 0 means the user cancelled; any other code throws.
            bool success = API.API.GetOpenFileName(ref _ofn);
            if (!success)
            {
                int err = API.API.CommDlgExtendedError();
                if (err != 0)
                {
                    throw new ApplicationException("Couldn't show file open dialog - " + err.ToString());
                }
            }
            return success;
        }
        
        /// <summary>
        /// This callback function processes messages intended for a standard dialog box hook procedure
        /// </summary>
        private IntPtr FileDialogHookProc(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
        {
            // Returning zero lets the dialog carry on with its default handling of every message.
            if(hWnd == IntPtr.Zero) return IntPtr.Zero;

            switch (msg)
            {
                case _WM_INITDIALOG:
                    InitPreview(hWnd);
                    return IntPtr.Zero;

                case _WM_SIZE:
                    FindAndResizePanels(hWnd);
                    return IntPtr.Zero;

                case _WM_NOTIFY:
                    break;

                default:
                    return IntPtr.Zero;
            }

            // Only WM_NOTIFY reaches here; lParam points to an OFNOTIFY whose header holds the
            // notification code.
            API.API.OfNotify notify = (API.API.OfNotify)Marshal.PtrToStructure(lParam, typeof(API.API.OfNotify));
            int code = notify.hdr.code;
            switch (code)
            {
                case _CDN_SELCHANGE:
                    FindAndResizePanels(hWnd);

                    // hWnd is the hooked child dialog, so the message and the preview target its
                    // parent, the Explorer-style dialog.
                    IntPtr hDialog = API.API.GetParent(hWnd);
                    StringBuilder mPath = new StringBuilder(_MAX_PATH);
                    uint result = API.API.SendMessage(
                        hDialog,
                        _CDM_GETFILEPATH,
                        _MAX_PATH, mPath);
                    string fullPath = mPath.ToString();

                    System.Text.UnicodeEncoding uc = new System.Text.UnicodeEncoding();
                    Byte[] filenameBytes = uc.GetBytes(fullPath);
                    // Mirrors the selected path into the file name buffer as UTF-16 bytes.
                    Marshal.Copy(filenameBytes, 0, _fileNameBuffer, filenameBytes.Length);

                    if (SelectionChanged != null) SelectionChanged(_userControl, fullPath);

                    break;
                case _CDN_FOLDERCHANGE:
                    if (SelectionChanged != null) SelectionChanged(_userControl, string.Empty);
                    break;
            }

            return IntPtr.Zero;
        }

        /// <summary>
        /// Moves the Preview control into the dialog window so it is laid out and shown with it.
        /// </summary>
        private void InitPreview(IntPtr hWnd)
        {
            if(_userControl == null) return;
            IntPtr hDialog = API.API.GetParent(hWnd);
            API.API.SetParent(_userControl.Handle, hDialog);
        }

        /// <summary>
        /// Splits the dialog's client width between the file panel and the preview. Example: client
        /// right 600 and panel left 10 give a width of 590, so the panel becomes 295+3 = 298 wide
        /// and ends at 308; the preview then starts at 314 and is 600-308-9 = 283 wide, with the
        /// panel's top and height. If the panel isn't found, containerRec stays empty and the
        /// preview gets x 6 and height 0.
        /// </summary>
        private void FindAndResizePanels(IntPtr hWnd)
        {
            if (_userControl == null) return;

            IntPtr hDialog = API.API.GetParent(hWnd);
            IntPtr hPanel = API.API.GetDlgItem(hDialog, _CONTENT_PANEL_ID);

            Rectangle dialogRec = new Rectangle(0, 0, 0, 0);

            Rectangle containerRec = new Rectangle(0, 0, 0, 0);
            API.API.RECT dialogRect = new API.API.RECT();
            API.API.GetClientRect(hDialog, ref dialogRect);
            dialogRec.X = dialogRect.left;
            dialogRec.Y = dialogRect.top;
            dialogRec.Width = dialogRect.right - dialogRect.left;
            dialogRec.Height = dialogRect.bottom - dialogRect.top;

            #region Resize the Explorer Panel
            if (hPanel != IntPtr.Zero)
            {
                API.API.RECT panelRect = new API.API.RECT();
                API.API.GetWindowRect(hPanel, ref panelRect);
                API.API.POINT upperLeft;
                upperLeft.X = panelRect.left;
                upperLeft.Y = panelRect.top;
                // GetWindowRect returns screen coordinates, so both corners are converted to the
                // dialog's client space before use.
                API.API.ScreenToClient(hDialog, ref upperLeft);
                API.API.POINT lowerRight;
                lowerRight.X = panelRect.right;
                lowerRight.Y = panelRect.bottom;
                API.API.ScreenToClient(hDialog, ref lowerRight);
                containerRec.X = upperLeft.X;
                containerRec.Width = lowerRight.X - upperLeft.X;
                containerRec.Y = upperLeft.Y;
                containerRec.Height = lowerRight.Y - upperLeft.Y;

                int width = dialogRec.Right - containerRec.Left;
                containerRec.Width = (width / 2) + _PANEL_GAP_FACTOR;

                API.API.MoveWindow(
                    hPanel,
                    containerRec.Left,
                    containerRec.Top,
                    containerRec.Width,
                    containerRec.Height,
                    true);
            }
            #endregion

            #region Resize User Control

            Rectangle panelRec = new Rectangle(
                containerRec.Right + 6,
                containerRec.Top,
                dialogRec.Right - containerRec.Right - 9,
                containerRec.Bottom - containerRec.Top);
            
            API.API.MoveWindow(
                _userControl.Handle,
                panelRec.X,
                panelRec.Y,
                panelRec.Width,
                panelRec.Height,
                true);
            
            #endregion
        }

        /// <summary>
        /// Applies flagStandard and the three options each time, keeping any other flags already
        /// set. Read-only is hidden unless ShowReadOnly is set.
        /// </summary>
        private void SetFlags()
        {
            // Example: ShowHelp on with the other two options at their defaults yields
            // flagStandard | SHOWHELP | HIDEREADONLY.
            int flags = (_ofn.Flags & ~(_OFN_SHOWHELP | _OFN_HIDEREADONLY | _OFN_ALLOWMULTISELECT)) | flagStandard;
            if (_showHelp) flags |= _OFN_SHOWHELP;
            if (!_showReadOnly) flags |= _OFN_HIDEREADONLY;
            if (_multiSelect) flags |= _OFN_ALLOWMULTISELECT;
            _ofn.Flags = flags;
        }

        /// <summary>
        /// Disposes the object
        /// </summary>
        public virtual void Dispose()
        {
            Dispose(true);
        }

        /// <summary>
        /// Disposes the object.
        /// </summary>
        /// <param name="disposing">whether its disposing or not</param>
        public void Dispose(bool disposing)
        {
            if (disposing)
            {
                // The finalizer passes false, so only an explicit Dispose stops finalization; both
                // paths free the three native blocks.
                GC.SuppressFinalize(this);
            }

            Marshal.FreeCoTaskMem(_fileNameBuffer);
            Marshal.FreeCoTaskMem(_fileTitleBuffer);
            Marshal.FreeCoTaskMem(_ipTemplate);
        }
        #endregion

    }

    /// <summary>
    /// Same wrapper driving the save dialog; only the flags, the native call and the result parsing
    /// differ.
    /// </summary>
    public class SaveFileDialog : OpenFileDialog
    {
        public SaveFileDialog()
        {
            // Adds overwrite prompting, no network button and no shortcut dereferencing to the
            // base flags; later SetFlags calls keep these bits.
            _ofn.Flags = (_ofn.Flags |
                _OFN_OVERWRITEPROMPT |
                _OFN_EXPLORER |
                _OFN_ENABLEHOOK |
                _OFN_NONETWORKBUTTON |
                _OFN_NODEREFERENCELINKS);
        }

        /// <summary>
        /// Opens the file dialog
        /// </summary>
        protected override bool OpenFile()
        {
            bool success = API.API.GetSaveFileName(ref _ofn);
            if (!success)
            {
                int err = API.API.CommDlgExtendedError();
                if (err != 0)
                {
                    throw new ApplicationException("Couldn't show file open dialog - " + err.ToString());
                }
            }
            return success;
        }

        protected override void CalcFilenames()
        {
            long pIntPtrlFile = (long)_ofn.lpstrFile;
            // Reads only the first string in the buffer; FileNames keeps whatever it held before.
            _filename = GetFilename(true);
        }
    }
}

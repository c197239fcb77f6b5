/*
 * Shows a three-by-three grid of check buttons, each tagged with a ContentAlignment, and keeps
 * that grid in step with a stored alignment. Setting ContentAlignment checks the matching button
 * while bLoading is set, so no event comes back. A user click, or a checked-button change made
 * while bLoading is clear, reads the checked button's tag into the stored value and raises
 * OnAlignmentChanged.
 */
using System.Windows.Forms;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls {
  public partial class KryptonAlignmentPanel : KryptonBasicPanel {
    #region Declarations
    public delegate void OnAlignmentChangedEventHandler(ContentAlignment e);

    public event OnAlignmentChangedEventHandler OnAlignmentChanged;

    private ContentAlignment _align = ContentAlignment.MiddleCenter;
    #endregion
    #region Initialization
    public KryptonAlignmentPanel() {      
      InitializeComponent();
      InitializeLanguage();
    }

    private void InitializeLanguage() {
      
    }

    /// <summary>
    /// True only while SetAlignment changes the checked button, so kAlignment_CheckedButtonChanged
    /// ignores that change.
    /// </summary>
    private bool bLoading = false;  
    #endregion
    #region Properties
    public ContentAlignment ContentAlignment {
      get {
        return _align;
      }
      set {
        _align=value;
        SetAlignment();
      }
    }
    #endregion
    #region Procedures and Functions
    private void SetAlignment() {
      if(kAlignment==null || kAlignment.CheckButtons==null) return;
      bLoading=true;
      // For TopRight, the loop skips the TopLeft and TopCenter buttons, then checks and focuses
      // chkTopRight and stops.
      foreach(KryptonCheckButton c in kAlignment.CheckButtons) {
        if(c==null || c.Tag==null) return;
        ContentAlignment align = (ContentAlignment)c.Tag;
        if(align != _align) {
          continue;
        }
        kAlignment.CheckedButton = c;
        c.Focus();
        break;
      }
      bLoading=false;
    }

    private void LaunchAlignment() {
      if(kAlignment.CheckedButton==null || kAlignment.CheckedButton.Tag==null) return;
      _align = (ContentAlignment)kAlignment.CheckedButton.Tag;
      if(OnAlignmentChanged != null) OnAlignmentChanged(_align);
    }
    #endregion
    #region Events
    private void CheckButton_Click(object sender, System.EventArgs e) {
     LaunchAlignment();
    }

    private void kAlignment_CheckedButtonChanged(object sender, System.EventArgs e) {
      if(bLoading) return;
      LaunchAlignment();
    }
    #endregion
  }
}

/*
 * A square control where the user picks an angle by clicking or dragging; the angle is drawn by an
 * AngleRadius object held in a. The Angle property stores into that object, raises AngleChanged
 * with the old and new values outside the designer, and repaints. Sizing waits for the window
 * handle: SizeChanged is ignored until the handle exists, and OnHandleCreated applies the current
 * size once it does. Colors and font come from the Krypton global palette and are read again when
 * it or the control's palette changes.
 */
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls {
  public class KryptonAnglePanel : KryptonBasicPanel {
    public delegate void AngleChangedDelegate(int oldAngle,int newAngle);
    public event AngleChangedDelegate AngleChanged;

    #region Initialization
    public KryptonAnglePanel() {
      SetStyle(ControlStyles.AllPaintingInWmPaint, true);
      SetStyle(ControlStyles.DoubleBuffer, true);
      SetStyle(ControlStyles.ResizeRedraw, true);
      SetStyle(ControlStyles.SupportsTransparentBackColor, true);
      UpdateStyles();
      BackColor = Color.Transparent;

      InitializeComponent();
      InitializeLanguage();

      // Created after InitializeComponent; members that may run earlier return early while a is
      // null.
      a = new AngleRadius();

      setDrawRegion();

      KryptonManager.GlobalPaletteChanged += new System.EventHandler(KryptonManager_GlobalPaletteChanged);
      InitColors();
    }

    ~KryptonAnglePanel() {
      KryptonManager.GlobalPaletteChanged -= new System.EventHandler(KryptonManager_GlobalPaletteChanged);
    }

    private void InitializeLanguage() {
      
    }

    private void KryptonManager_GlobalPaletteChanged(object sender, System.EventArgs e) {
      InitColors();
    }

    private void InitColors() {
      IPalette p = KryptonManager.CurrentGlobalPalette;
      if(p == null) return;

      if(a == null) return;
      // Outline is a darkened palette back color and Fill is the checked-button gradient middle
      // color; Invalidate then repaints with them.
      a.Outline = ControlPaint.Dark(p.GetBackColor1(PaletteBackStyle.ControlClient, PaletteState.Tracking));
      a.Fill = p.ColorTable.ButtonCheckedGradientMiddle;

      Font = p.GetContentShortTextFont(PaletteContentStyle.ButtonCheckItem, PaletteState.Tracking);

      p = null;
      Invalidate();
    }
    #endregion
    #region Procedures and functions

    AngleRadius a;

    public int Angle {
      get {
        if(a==null) return 0;
        return a.Angle;
      }
      set {
        if(a == null) return;
        int iA = a.Angle;
        a.Angle = value;
        if(!DesignMode && AngleChanged!=null) AngleChanged(iA,value);
        this.Refresh();
      }
    }

    private void KryptonAnglePanel_SizeChanged(object sender, System.EventArgs e) {
      // Before the handle exists the control is not squared; OnHandleCreated later calls
      // setDrawRegion with the size reached by then.
      if(!IsHandleCreated) return;
      // Changing Height re-enters this handler, which then finds Height equal to Width and ends
      // the chain.
      Height = Width;
      setDrawRegion();
    }

    private void setDrawRegion() {
      if(a == null) return;
      a.Resize(new Rectangle(0,0,Width,Height));
      this.Refresh();
    }

    protected override void OnPaletteChanged(System.EventArgs e) {
      base.OnPaletteChanged(e);
      InitColors();
    }

    protected override void OnHandleCreated(System.EventArgs e) {
      base.OnHandleCreated(e);
      setDrawRegion();
    }

    protected override void OnPaint(System.Windows.Forms.PaintEventArgs e) {
      // With no object, even base painting is skipped.
      if(a == null) return;
      base.OnPaint(e);
      Graphics g = e.Graphics;
    
      a.Draw(g);


      g = null;
    }

    #endregion
    #region DesignerCode

    private void KryptonAnglePanel_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
      if(a == null) return;
      int r = a.FindAngle(new Point(e.X,e.Y));
      // A result of int.MinValue is ignored, so neither Angle nor AngleChanged is touched.
      if(r!=int.MinValue) {
        Angle = r;
        Refresh();
      }
    }

    private void KryptonAnglePanel_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e) {
      if(a == null) return;
      if(e.Button == MouseButtons.Left || e.Button== MouseButtons.Right)  {
        int r = a.FindAngle(new Point(e.X,e.Y));
        if(r!=int.MinValue) {
          Angle = r;
          Refresh();
        }
      }
    }

    private System.ComponentModel.IContainer components = null;

    protected override void Dispose(bool disposing) {
      // Detaches this control from the static GlobalPaletteChanged event; the finalizer repeats
      // this.
      if(disposing) {
        KryptonManager.GlobalPaletteChanged -= new System.EventHandler(KryptonManager_GlobalPaletteChanged);
      }
      if(disposing && components != null) {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent() {
      this.SuspendLayout();
      this.Name = "KryptonAnglePanel";
      this.Size = new System.Drawing.Size(40, 40);
      this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.KryptonAnglePanel_MouseMove);
      this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.KryptonAnglePanel_MouseDown);
      this.SizeChanged += new System.EventHandler(this.KryptonAnglePanel_SizeChanged);
      this.ResumeLayout(false);
    }
    #endregion
  }
}

/*
 * A square control where the user picks an angle and an altitude by clicking or dragging; both are
 * drawn by an AngleRadius object held in a, which is set to altitude mode. The Angle and Altitude
 * properties store into that object, raise their change events with the old and new values, and
 * repaint. The mouse handlers pass pointer positions to the object and feed the values it returns
 * into those properties. Colors and font come from the Krypton global palette and are read again
 * whenever it or the control's own palette changes.
 */
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls {
  public class KryptonAngleAltitudePanel : KryptonBasicPanel {
    public delegate void AngleChangedDelegate(int oldAngle, int newAngle);
    public event AngleChangedDelegate AngleChanged;

    public delegate void AltitudeChangedDelegate(int oldAltituede, int newAltituede);
    public event AltitudeChangedDelegate AltitudeChanged;


    #region Initialization
    public KryptonAngleAltitudePanel() {
      SetStyle(ControlStyles.AllPaintingInWmPaint, true);
      SetStyle(ControlStyles.DoubleBuffer, true);
      SetStyle(ControlStyles.ResizeRedraw, true);
      SetStyle(ControlStyles.SupportsTransparentBackColor, true);
      UpdateStyles();
      BackColor = Color.Transparent;

      InitializeComponent();
      InitializeLanguage();

      // a is created only after InitializeComponent, so each member that could run before this
      // point returns early while it is null.
      a = new AngleRadius();
      a.AltitudeMode = true;

      setDrawRegion();

      KryptonManager.GlobalPaletteChanged += new System.EventHandler(KryptonManager_GlobalPaletteChanged);
      InitColors();
    }

    /// <summary>
    /// Removing a new delegate with the same target and method detaches the one added in the
    /// constructor; Dispose does the same.
    /// </summary>
    ~KryptonAngleAltitudePanel() {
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
      a.Outline = ControlPaint.Dark(p.GetBackColor1(PaletteBackStyle.ControlClient, PaletteState.Tracking));
      a.Fill = p.ColorTable.ButtonCheckedGradientMiddle;

      Font = p.GetContentShortTextFont(PaletteContentStyle.ButtonCheckItem, PaletteState.Tracking);

      p = null;
      Invalidate();
    }
    #endregion

    #region Procedures and Functions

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
        // The event fires on every set, even when value equals the old angle, but never in the
        // designer.
        if(!DesignMode && AngleChanged!=null) AngleChanged(iA,value);
        this.Refresh();
      }
    }

    public int Altitude {
      get {
        // Without the object, Altitude reads as 90 while Angle reads as 0.
        if(a==null) return 90;
        return a.Altitude;
      }
      set {
        if(a == null) return;
        int iA = a.Altitude;
        a.Altitude = value;
        if(!DesignMode && AltitudeChanged != null) AltitudeChanged(iA, value);
        this.Refresh();
      }
    }

    

    private void KryptonAngleAltitudePanel_SizeChanged(object sender, System.EventArgs e) {
      // Setting Height raises SizeChanged again: a resize to 60 by 40 becomes 60 by 60, the nested
      // call finds the sizes equal, and setDrawRegion runs twice for 60 by 60.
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

    protected override void OnPaint(System.Windows.Forms.PaintEventArgs e) {
      if(a == null) return;
      base.OnPaint(e);
      Graphics g = e.Graphics;
    
      a.Draw(g);


      g = null;
    }

    #endregion

    #region DesignerCode

    private void KryptonAngleAltitudePanel_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
      if(a == null) return;
      // An angle result of int.MinValue is skipped and leaves Angle as it was, but the altitude
      // result is always applied.
      int r = a.FindAngle(new Point(e.X, e.Y));
      int t = a.FindAltitude(new Point(e.X, e.Y));
      if(r != int.MinValue) {
        Angle = r;
        Refresh();
      }
      Altitude = t;
      Refresh();
    }

    private void KryptonAngleAltitudePanel_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e) {
      if(a == null) return;
      // Only a single left or right button counts; with both held, e.Button is the combined flag
      // and matches neither test.
      if(e.Button == MouseButtons.Left || e.Button == MouseButtons.Right) {
        int r = a.FindAngle(new Point(e.X, e.Y));
        int t = a.FindAltitude(new Point(e.X, e.Y));
        if(r != int.MinValue) {
          Angle = r;
          Refresh();
        }
        Altitude = t;
        Refresh();
      }
    }

    private System.ComponentModel.IContainer components = null;

    protected override void Dispose(bool disposing) {
      if(disposing) KryptonManager.GlobalPaletteChanged -= new System.EventHandler(KryptonManager_GlobalPaletteChanged);
      if(disposing && components != null) {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent() {
      this.SuspendLayout();
      this.Name = "KryptonAngleAltitudePanel";
      this.Size = new System.Drawing.Size(40, 40);
      this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.KryptonAngleAltitudePanel_MouseMove);
      this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.KryptonAngleAltitudePanel_MouseDown);
      this.SizeChanged += new System.EventHandler(this.KryptonAngleAltitudePanel_SizeChanged);
      this.ResumeLayout(false);
    }
    #endregion
  }
}

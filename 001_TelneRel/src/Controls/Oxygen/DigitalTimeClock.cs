/*
 * Shows a digital clock as a Windows Forms user control and hands all state and drawing to a
 * private TimeClock object. Each designer property setter passes its value to that object and
 * invalidates the control, so the next OnPaint redraws through it. The constructor builds the
 * TimeClock, then sets its font and size. Font and size changes are passed on as they happen.
 * Dispose releases the TimeClock and clears the field, after which getters return fixed defaults
 * and setters do nothing.
 */
namespace TelneRel.Controls.Oxygen {
  using System;
  using System.ComponentModel;
  using System.Windows.Forms;
  using System.Drawing;

  [Serializable]
  [Designer(typeof(DigitalTimeClockDesigner))]
  [ToolboxBitmap(typeof(Timer))]
  [DefaultProperty("Name")]
  public class DigitalTimeClock : UserControl, IBackColor {
    /// <summary>
    /// Created in the constructor and set back to null by DeInit. Every member checks it first, so
    /// calls after disposal are harmless.
    /// </summary>
    private TimeClock dc = null;
    
    [Category("Clock")]
    [Description("Gets or sets the clock style.")]
    public ClockStyle ClockStyle {
      // With no TimeClock, the getters report fixed defaults, such as SingleStyle here, White or
      // Yellow for colours and TimeSpan.Zero for Time.
      get { if (dc == null) return ClockStyle.SingleStyle; else return dc.ClockStyle; }
      set { 
        if (dc == null) return; 
        dc.ClockStyle = value; 
        // Invalidate queues a repaint, so the new value appears on the next OnPaint.
        this.Invalidate(); 
      }
    }
    [Editor(typeof(System.Windows.Forms.Design.FileNameEditor), typeof(System.Drawing.Design.UITypeEditor))]
    [Category("Clock")]
    [Description("Gets or sets the clock image path.")]
    public string ImagePath {
      get { if (dc == null) return string.Empty; else return dc.ImagePath; }
      set { 
        if (dc == null) return; 
        dc.ImagePath = value; 
        this.Invalidate(); 
      }
    }
    [Category("Clock")]
    [Description("Gets or sets whether the clock image is visible.")]
    public bool ImageVisible {
      get { if (dc == null) return false; else return dc.ImageVisible; }
      set { 
        if (dc == null) return; 
        dc.ImageVisible = value; 
        this.Invalidate(); 
      }
    }
    [Category("Clock")]
    [Description("Gets or sets the clock text time."), ]
    public Color ColorTextTime {
      get { if (dc == null) return Color.White; else return dc.ColorTextTime; }
      set { 
        if (dc == null) return; 
        dc.ColorTextTime = value; 
        this.Invalidate(); 
      }
    }
    [Category("Clock")]
    [Description("Gets or sets the clock text second time.")]
    public Color ColorTextSeconds {
      get { if (dc == null) return Color.White; else return dc.ColorTextSeconds; }
      set { 
        if (dc == null) return; 
        dc.ColorTextSeconds = value; 
        this.Invalidate(); 
      }
    }
    [Category("Clock")]
    [Description("Gets or sets the clock seconds.")]
    public Color ColorSeconds {
      get { if (dc == null) return Color.White; else return dc.ColorSeconds; }
      set { 
        if (dc == null) return; 
        dc.ColorSeconds = value; 
        this.Invalidate(); 
      }
    }
    [Category("Clock")]
    [Description("Gets or sets the clock five seconds.")]
    public Color ColorFiveSeconds {
      get { if (dc == null) return Color.Yellow; else return dc.ColorFiveSeconds; }
      set { 
        if (dc == null) return; 
        dc.ColorFiveSeconds = value; 
        this.Invalidate(); 
      }
    }
    [Category("Clock")]
    [Description("Gets or sets the clock time value.")]
    public virtual TimeSpan Time {
      get { if (dc == null) return TimeSpan.Zero; else return dc.Time; }
      set { 
        if (dc == null) return;
        dc.Time = value; 
        this.Invalidate();
      }
    }
    [Category("Clock")]
    [Description("Gets or sets the clock time format.")]
    public ClockTimeFormat TimeFormat {
      get { if (dc == null) return ClockTimeFormat.HHmmss; else return dc.TimeFormat; }
      set { 
        if (dc == null) return;
        dc.TimeFormat = value;
        this.Invalidate();
      }
    }
    
    public DigitalTimeClock() {
      InitializeComponent();
      this.BackColor = Color.Black;
      this.DoubleBuffered = true;
      // The TimeClock gets a Graphics from CreateGraphics and is then sized to the control's
      // current Size.
      dc = new TimeClock(this.CreateGraphics());
      // Only the font name and style follow the control's font. The size is fixed at 10 points, so
      // changing Font.Size has no effect on the clock text.
      dc.Font = new Font(this.Font.Name, 10F, this.Font.Style);
      dc.Resize(this.Size);
    }
    
    protected override void OnFontChanged(EventArgs e) {
      base.OnFontChanged(e);
      if (dc == null) return;
      dc.Font = new Font(this.Font.Name, 10F, this.Font.Style);
    }
    /// <summary>
    /// All drawing goes to the TimeClock through the paint Graphics. Double buffering, set in the
    /// constructor, keeps frequent redraws from flickering.
    /// </summary>
    protected override void OnPaint(PaintEventArgs e) {
      if (dc == null) return;
      dc.Paint(e.Graphics);
    }
    protected override void OnResize(EventArgs e) {
      base.OnResize(e);
      if (dc == null) return;
      // The new size must reach the TimeClock before the invalidate so the repaint uses the
      // updated layout.
      dc.Resize(this.Size);
      this.Invalidate();
    }

    private void DeInit() {
      if (dc == null) return;
      dc.Dispose();
      dc = null;
    }

    /// <summary>
    /// DeInit runs whether or not disposing is true, and it runs before base.Dispose, so the
    /// TimeClock is released even on the finalizer path.
    /// </summary>
    protected override void Dispose(bool disposing) {
      if (disposing && (components != null)) {
        components.Dispose();
      }
      DeInit();
      base.Dispose(disposing);
    }

    #region Component Designer generated code
    private System.ComponentModel.IContainer components = null;
    
    private void InitializeComponent() {
      this.components = new System.ComponentModel.Container();
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
    }
    #endregion
  }
}

/*
 * Shows a borderless splash window whose pixels are pushed to the screen with UpdateLayeredWindow
 * instead of normal painting. Each repaint clones the splash bitmap, paints an optional image,
 * three captions and a progress bar onto the clone, and hands the result to the layered window. A
 * System.Timers.Timer ticks every 100 ms on a pool thread. Each tick checks an inactivity timeout,
 * moves the progress bar, and queues the repaint onto the UI thread. Callers, COM clients
 * included, call Initialize, AsyncShow, AsyncShowProgress and AsyncClose. Each of these marshals
 * to the UI thread itself. If neither a show nor a progress update arrives within Timeout seconds,
 * the form closes and disposes itself.
 */
using System;
using System.Timers;
using System.Drawing;
using System.Threading;
using System.Reflection;
using System.Drawing.Drawing2D;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using TelneRel;
using TelneRel.Functions;
using TelneRel.Functions.SystemInfo;
using TelneRel.Properties;

using TelneRel.API.OS;
using TelneRel.API.Windows;
using TelneRel.API.Structures;

namespace TelneRel.Forms
{
    /// <summary>
    /// With ClassInterfaceType.None no class interface is generated, so COM clients reach the form
    /// through the interfaces it implements, such as ISplashForm.
    /// </summary>
    [ComVisible(true)]
    [Guid("D9F29AA6-C4BB-4F4B-93CE-28E39F72902D")]
    [ClassInterface(ClassInterfaceType.None)]
    public class SplashForm : Form, ISplashForm
    {
        /// <summary>
        /// Re-targets Dispose onto the UI thread through Invoke.
        /// </summary>
        private delegate void DisposeCallback(bool disposing);
        /// <summary>
        /// Cached in dc by Draw so that each timer tick reuses one delegate for BeginInvoke.
        /// </summary>
        private delegate void DrawCallback();
        /// <summary>
        /// Re-targets AsyncShowProgress onto the UI thread with both of its arguments.
        /// </summary>
        private delegate void ShowProgressDelegate(string sText, double dPercent);
        #region Public fields & properties

        /// <summary>
        /// Drawn at ImagePosition at its own pixel size, over the splash bitmap and under all text.
        /// </summary>
        public Image Image { get; set; }
        public Point ImagePosition { get; set; }

        /// <summary>
        /// Set from the text passed to AsyncShowProgress and drawn with CaptionStyle.
        /// </summary>
        [ComVisible(true)]
        public string Caption { get; set; }
        public Point CaptionPosition { get; set; }
        public StringAlignment CaptionAlignment { get; set; }
        public GraphicText CaptionStyle { get; set; }

        /// <summary>
        /// Rebuilt from AppVersion and AppDateTime by InitDefault and by Initialize, so a value
        /// assigned earlier is overwritten by those calls.
        /// </summary>
        [ComVisible(true)]
        public string SubCaption { get; set; }
        public Point SubCaptionPosition { get; set; }
        public StringAlignment SubCaptionAlignment { get; set; }
        public GraphicText SubCaptionStyle { get; set; }

        /// <summary>
        /// Has no style of its own: Drawing renders it with CaptionStyle, anchored to the top of
        /// its rectangle.
        /// </summary>
        [ComVisible(true)]
        public string VersionCaption { get; set; }
        public Point VersionCaptionPosition { get; set; }
        public StringAlignment VersionCaptionAlignment { get; set; }

        /// <summary>
        /// IsLayered and IsTransparent are read only in OnLoad to build the extended window style,
        /// so changing them after load has no effect.
        /// </summary>
        public bool IsLayered { get; set; }
        public bool IsTransparent { get; set; }
        /// <summary>
        /// Gates only the double-click close; AsyncClose and the timeout close the form regardless.
        /// </summary>
        public bool IsClosable { get; set; }

        /// <summary>
        /// X shifts the bar right and also shortens the full determinate width; Y is the bar's row
        /// in bitmap pixels.
        /// </summary>
        public Point ProgressBarLocation { get; set; }
        public Color ProgressBarColor { get; set; }

        /// <summary>
        /// Seconds without AsyncShow or AsyncShowProgress before CheckTimeout closes the form.
        /// </summary>
        public uint Timeout { get; set; }
        #endregion

        #region Private fields
        /// <summary>
        /// Created by the constructor, enabled by StartTimer from OnLoad, disabled by AsyncClose,
        /// and released by DeInitTimer.
        /// </summary>
        private System.Timers.Timer tmr = null;
        /// <summary>
        /// Composite for a single repaint; it is disposed in Drawing's finally block.
        /// </summary>
        private Bitmap _temp = null;
        private Bitmap _splashImage = null;
        /// <summary>
        /// Cursor position at left-button press, in client coordinates, used as the drag anchor.
        /// </summary>
        private Point _startPoint = Point.Empty;
        private string AppVersion = string.Empty;
        private DateTime AppDateTime = DateTime.UtcNow;
        /// <summary>
        /// Time of the last activity; CheckTimeout measures Timeout from here.
        /// </summary>
        private DateTime dtTimeout = DateTime.UtcNow;

        /// <summary>
        /// Width of the sliding segment in indeterminate mode, and the full bar width when there is
        /// no splash image.
        /// </summary>
        private const Int32 progressBarFixed = 512;

        private Size progressBarSize = new Size(progressBarFixed, 4);
        /// <summary>
        /// Any negative value selects the indeterminate sliding bar; 0 to 100 selects a filled bar.
        /// </summary>
        private Double progressBarPercentage = -1;
        /// <summary>
        /// Starts one segment width to the left, so the first sliding segment enters from
        /// off-bitmap.
        /// </summary>
        private Int32 progressBarX = -progressBarFixed;
        /// <summary>
        /// Stays empty until the first timer tick calculates it, so DrawProgressBar skips the bar
        /// on earlier draws.
        /// </summary>
        private Rectangle progressBarArea = Rectangle.Empty;

        private DrawCallback dc;

        /// <summary>
        /// Set by Timer_Elapsed and cleared at the end of Drawing, so ticks that arrive while a
        /// repaint is still queued do not queue more.
        /// </summary>
        private Boolean bTimerRunning = false;
        /// <summary>
        /// Makes the timeout close run once even though later ticks still call CheckTimeout.
        /// </summary>
        private Boolean bTimeoutReached = false;
        #endregion

        #region Construction & destruction
        /// <summary>
        /// A null iSplash falls back to Resources.Splash. The window is centred on the primary
        /// screen from the bitmap size: a 1920-pixel-wide screen and a 512-pixel-wide bitmap give
        /// Left = 960 - 256 = 704. Width and Height are zeroed, and the visible size comes from the
        /// bitmap passed to UpdateLayeredWindow.
        /// </summary>
        public SplashForm(Bitmap iSplash, Assembly asm, Image img)
        {
            if (iSplash == null)
                iSplash = Resources.Splash;
            InitializeComponent();

            _splashImage = iSplash;
            Image = img;
            ImagePosition = new Point(15, 15);
            ProgressBarLocation = new Point(0, 167);
            ProgressBarColor = Color.FromArgb(255, 244, 114, 28);
            Timeout = 180;  // 3 minutes

            this.CaptionStyle = new GraphicText();
            this.SubCaptionStyle = new GraphicText();

            this.StartPosition = FormStartPosition.Manual;
            this.FormBorderStyle = FormBorderStyle.None;
            this.ShowInTaskbar = false;

            this.DoubleBuffered = true;

            if (_splashImage != null)
            {
                this.Left = Screen.PrimaryScreen.Bounds.Width / 2 - _splashImage.Width / 2;
                this.Top = Screen.PrimaryScreen.Bounds.Height / 2 - _splashImage.Height / 2;

                this.Width = 0;
                this.Height = 0;
                this.IsLayered = true;
                this.IsTransparent = false;
            }

            // With no assembly, AppVersion stays empty and AppDateTime keeps the construction
            // time.
            if (asm != null)
            {
                AppVersion = asm.GetName().Version.ToString();                
                AppDateTime = TelneRel.AssemblyDateTimeAttribute.GetAssemblyBuildDate(asm);
            }

            // InitDefault reads AppVersion and AppDateTime for SubCaption, so it must follow the
            // assembly lookup.
            InitDefault();
            InitTimer();
        }

        /// <summary>
        /// These overloads chain down to the main constructor, and the parameterless one uses the
        /// default splash and the entry assembly.
        /// </summary>
        public SplashForm(Bitmap iSplash, Assembly asm) : this(iSplash, asm, null) { }
        public SplashForm(Bitmap iSplash) : this(iSplash, Assembly.GetEntryAssembly()) { }
        public SplashForm() : this(null) { }
        #endregion

        /// <summary>
        /// Runs teardown on the thread that owns the handle. Invoke blocks the caller until the
        /// timer is released and the base disposal finishes.
        /// </summary>
        [ComVisible(true)]
        protected override void Dispose(bool disposing)
        {
            if (this.InvokeRequired)
                this.Invoke(new DisposeCallback(Dispose), new object[] { disposing });
            else
            {
                DeInitTimer();
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// The extended style is set before StartTimer, because StartTimer's first Drawing calls
        /// UpdateLayeredWindow, and that needs the layered style (0x80000) already applied.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            Int32 exstyle = this.CreateParams.ExStyle;
            if (this.IsLayered)
            {
                exstyle |= 0x80000;
            }
            if (this.IsTransparent)
            {
                exstyle |= 0x20;
            }

            modWindows.SetWindowLong(this.Handle, (int)WindowLongIndexFlags.GWL_EXSTYLE, exstyle);

            StartTimer();
            base.OnLoad(e);
        }

        #region Event handling

        #region Moving
        /// <summary>
        /// Moves the window by the cursor's offset from the press point. A press at (10,10) and a
        /// move to (15,12) shift it by (+5,+2). Because the window follows the cursor, the anchor
        /// stays valid.
        /// </summary>
        private void LayeredForm_MouseMove(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                this.Top += e.Y - _startPoint.Y;
                this.Left += e.X - _startPoint.X;
            }
        }
        private void LayeredForm_MouseDown(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                _startPoint = new Point(e.X, e.Y);
            }
        }
        /// <summary>
        /// Only a left double-click closes the form, and only when IsClosable is set.
        /// </summary>
        private void LayeredForm_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (!this.IsClosable)
                return;

            if (e.Button == MouseButtons.Left)
            {
                Close();
            }
        }
        #endregion
        #endregion

        #region Public function & methods
        /// <summary>
        /// hSplash is a GDI bitmap handle passed as an int, and 0 keeps the current bitmap. If the
        /// handle cannot be converted, the form falls back to Resources.Splash. appDateTime is an
        /// OLE Automation date. Color.FromArgb(int) takes alpha from the high byte, so a colour
        /// with alpha 0 gives an invisible bar. Nothing is redrawn here; the next draw picks up the
        /// changes.
        /// </summary>
        [ComVisible(true)]
        public void Initialize(Int32 hSplash, Double appDateTime, String appVersion, Int32 progressBarColor)
        {
            if (hSplash != 0)
            {
                try
                {
                    IntPtr ptr = new IntPtr(hSplash);
                    _splashImage = Image.FromHbitmap(ptr);
                }
                catch
                {
                    _splashImage = Resources.Splash;
                }
            }

            this.AppVersion = appVersion;
            this.AppDateTime = DateTime.FromOADate(appDateTime);
            this.SubCaption = "Version: " + AppVersion + Environment.NewLine
                            + "Date: " + AppDateTime.ToString();
            this.ProgressBarColor = Color.FromArgb(progressBarColor);
        }

        /// <summary>
        /// These shorter overloads fill the missing arguments from current state. The colour comes
        /// from ProgressBarColor.ToArgb(), the version from AppVersion, and the date from a round
        /// trip through ToOADate.
        /// </summary>
        [ComVisible(true)]
        public void Initialize(Int32 hSplash, Double appDateTime, String appVersion)
        {
            this.Initialize(hSplash, appDateTime, appVersion, ProgressBarColor.ToArgb());
        }

        [ComVisible(true)]
        public void Initialize(Int32 hSplash, Double appDateTime)
        {
            this.Initialize(hSplash, appDateTime, AppVersion);
        }

        [ComVisible(true)]
        public void Initialize(Int32 hSplash)
        {
            this.Initialize(hSplash, AppDateTime.ToOADate());
        }
        /// <summary>
        /// From a worker thread, BeginInvoke queues the call and returns at once. On the UI thread
        /// the call restarts the timeout clock before showing the form.
        /// </summary>
        [ComVisible(true)]
        public void AsyncShow()
        {
            if (this.InvokeRequired)
            {
                MethodInvoker invoker = new MethodInvoker(AsyncShow);
                this.BeginInvoke(invoker);
                invoker = null;
            }
            else
            {
                dtTimeout = DateTime.UtcNow;
                this.Show();
                LibSystem.ShortWaitMsec(20); //Just to wait a bit for show
            }
        }
        /// <summary>
        /// The timer is disabled before Close so that no further ticks queue repaints against a
        /// closing form.
        /// </summary>
        [ComVisible(true)]
        public void AsyncClose()
        {
            if (this.InvokeRequired)
            {
                MethodInvoker invoker = new MethodInvoker(AsyncClose);
                this.BeginInvoke(invoker);
                invoker = null;
            }
            else
            {
                if (this.tmr != null)
                    this.tmr.Enabled = false;
                Close();
            }
        }

        /// <summary>
        /// IsDisposed is checked before BeginInvoke and again on the UI thread, because the form
        /// can be disposed between queueing and running. Values above 100 are clamped, so 150
        /// becomes 100. Negative values are kept and switch the bar to sliding mode. The caption is
        /// redrawn immediately, but the bar geometry is recalculated only on the next timer tick,
        /// up to 100 ms later.
        /// </summary>
        [ComVisible(true)]
        public void AsyncShowProgress(String sText, Double dPercent)
        {
            if (IsDisposed)
                return;
            
            if (this.InvokeRequired)
            {
                if (IsDisposed) return;
                ShowProgressDelegate showProgressDelegate = new ShowProgressDelegate(AsyncShowProgress);
                this.BeginInvoke(showProgressDelegate, new object[] { sText, dPercent });
                showProgressDelegate = null;
            }
            else
            {                
                if (IsDisposed) return;
                dtTimeout = DateTime.UtcNow;
                this.progressBarPercentage = dPercent;
                if (progressBarPercentage > 100)
                    progressBarPercentage = 100;
                this.Caption = sText;
                this.Drawing();
            }
        }

        /// <summary>
        /// Does nothing once DeInitTimer has cleared tmr. Otherwise it draws once at once, so the
        /// window appears before the first tick.
        /// </summary>
        public void StartTimer()
        {
            if (tmr == null)
                return;
            tmr.Enabled = true;
            Drawing();
        }
        #endregion


        #region Private function & methods

        /// <summary>
        /// Calibri is used if it is installed, and otherwise the family of CaptionStyle's current
        /// font. The 22-point size only carries the family, because the caption and sub-caption are
        /// rebuilt at 15 and 12 points. The caption is black with a 1-pixel black outline, and the
        /// sub-caption is white with no outline.
        /// </summary>
        private void InitDefault()
        {
            Font basefont = CaptionStyle.Font;
            foreach (FontFamily f in FontFamily.Families)
            {
                if (string.Compare(f.Name, "Calibri") != 0)
                    continue;
                basefont = new Font(f.Name, 22.0f);
                break;
            }

            CaptionPosition = new Point(15, 182);
            CaptionAlignment = StringAlignment.Near;

            CaptionStyle.Font = new Font(basefont.FontFamily, 15.0f);
            CaptionStyle.Fill.BlendColors = new Properties.ColorBlendItemsProperty(new Color[] { Color.Black, Color.Black }, new float[] { 0.0f, 1.0f });
            CaptionStyle.Border.BlendColors = new Properties.ColorBlendItemsProperty(new Color[] { Color.Black, Color.Black }, new float[] { 0.0f, 1.0f });
            CaptionStyle.Border.Size = 1.0f;
            CaptionStyle.Border.Visible = true;
            CaptionStyle.Shadow.Visible = false;


            SubCaption = "Version: " + AppVersion + Environment.NewLine
                       + "Date: " + AppDateTime.ToString();
            SubCaptionPosition = new Point(7, 132);
            SubCaptionAlignment = StringAlignment.Far;

            SubCaptionStyle.Font = new Font(basefont.FontFamily, 12);
            SubCaptionStyle.Fill.BlendColors = new Properties.ColorBlendItemsProperty(new Color[] { Color.White, Color.White }, new float[] { 0.0f, 1.0f });
            SubCaptionStyle.Border.Visible = false;
            SubCaptionStyle.Shadow.Visible = false;

            this.VersionCaptionAlignment = StringAlignment.Far;
            this.VersionCaptionPosition = new Point(7, 7);

            basefont = null;
            Timeout = 180;  // 3 minutes
            dtTimeout = DateTime.UtcNow;
        }
        /// <summary>
        /// Must run on the UI thread; Draw, AsyncShowProgress and StartTimer call it from there.
        /// Layers are painted in order: image, sub-caption, caption, version and bar, each over the
        /// previous ones. Each text rectangle is Bounds.Width - 2*X wide and Bounds.Height - Y
        /// tall. With a 512-pixel-wide window and SubCaptionPosition (7,132), the rectangle is 498
        /// wide, and the far-aligned text ends 7 pixels from the right edge.
        /// </summary>
        private void Drawing()
        {
            if (_splashImage == null)
                return;

            IntPtr hdcScreen = modWindows.GetDC(IntPtr.Zero);
            IntPtr dcmem = modWindows.CreateCompatibleDC(hdcScreen);
            IntPtr hbmp = IntPtr.Zero;
            IntPtr hOld = IntPtr.Zero;

            try
            {
                // Drawing on a clone leaves _splashImage untouched for the next repaint.
                _temp = _splashImage.Clone() as Bitmap;

                using (Graphics g = Graphics.FromImage(_temp))
                {
                    if (Image != null)
                    {
                        g.DrawImage(this.Image, this.ImagePosition.X, this.ImagePosition.Y, Image.Width, Image.Height);
                    }

                    if (!string.IsNullOrEmpty(SubCaption) && SubCaptionStyle != null)
                    {
                        using (StringFormat sf = new StringFormat())
                        {
                            sf.Alignment = SubCaptionAlignment;
                            SubCaptionStyle.Draw(g, SubCaption, new Rectangle(SubCaptionPosition, new Size(this.Bounds.Width - (SubCaptionPosition.X * 2), this.Bounds.Height - (SubCaptionPosition.Y))), sf);
                        }
                    }
                    if (!string.IsNullOrEmpty(this.Caption) && CaptionStyle != null)
                    {
                        using (StringFormat sf = new StringFormat())
                        {
                            sf.Alignment = CaptionAlignment;
                            CaptionStyle.Draw(g, Caption, new Rectangle(CaptionPosition, new Size(this.Bounds.Width - (CaptionPosition.X * 2), this.Bounds.Height - (CaptionPosition.Y))), sf);
                        }
                    }

                    if (!string.IsNullOrEmpty(this.VersionCaption) && CaptionStyle != null)
                    {
                        using (StringFormat sf = new StringFormat())
                        {
                            sf.LineAlignment = StringAlignment.Near;
                            sf.Alignment = VersionCaptionAlignment;
                            CaptionStyle.Draw(g, VersionCaption, new Rectangle(VersionCaptionPosition, new Size(this.Bounds.Width - (VersionCaptionPosition.X * 2), this.Bounds.Height - (VersionCaptionPosition.Y))), sf);
                        }
                    }

                    DrawProgressBar(g);
                }

                // GetHbitmap creates a new GDI bitmap owned by this method, which the finally
                // block deletes.
                hbmp = _temp.GetHbitmap(Color.FromArgb(0));
                hOld = modWindows.SelectObject(dcmem, hbmp);

                SizeStruct size = new SizeStruct();
                size.X = this._temp.Width;
                size.Y = this._temp.Height;

                PointStruct pointSource;
                pointSource = new PointStruct();
                pointSource.X = 0;
                pointSource.Y = 0;

                PointStruct topPos;
                topPos = new PointStruct();
                // Passing the current Left and Top keeps the window where it was dragged.
                topPos.X = this.Left;
                topPos.Y = this.Top;

                BlendFunctionStruct blend;
                blend = new BlendFunctionStruct();
                blend.BlendOp = (byte)BlendOperation.AC_SRC_OVER;
                blend.BlendFlags = (byte)BlendFlag.AC_SRC_ZERO;
                // Together with ULW_ALPHA, this makes the window use the bitmap's per-pixel alpha;
                // SourceConstantAlpha 255 adds no overall fade.
                blend.AlphaFormat = (byte)BlendAlpha.AC_SRC_ALPHA;
                blend.SourceConstantAlpha = 255;

                modWindows.UpdateLayeredWindow(this.Handle, hdcScreen, ref topPos, ref size, dcmem, ref pointSource, 0, ref blend, (int)UPDATE_FLAGS.ULW_ALPHA);
            }
            catch
            {
            }
            finally
            {
                if (hdcScreen != IntPtr.Zero)
                {
                    modWindows.ReleaseDC(IntPtr.Zero, hdcScreen);
                }
                if (hbmp != IntPtr.Zero)
                {
                    // The previous object is selected back into the memory DC before the bitmap is
                    // deleted, because a GDI bitmap still selected into a DC cannot be deleted.
                    hOld = modWindows.SelectObject(dcmem, hOld);
                    modWindows.DeleteObject(hbmp);
                }
                modWindows.DeleteDC(dcmem);
                if (_temp != null)
                {
                    _temp.Dispose();
                    _temp = null;
                }
                GC.Collect();
            }
            bTimerRunning = false;
        }
        /// <summary>
        /// The timer is created disabled, and its Elapsed events arrive on thread-pool threads, not
        /// the UI thread.
        /// </summary>
        private void InitTimer()
        {
            tmr = new System.Timers.Timer();
            tmr.Interval = 100;
            tmr.Elapsed += new ElapsedEventHandler(Timer_Elapsed);
        }
        /// <summary>
        /// From the timer thread the repaint is queued with BeginInvoke, and an exception from
        /// BeginInvoke is caught and ignored.
        /// </summary>
        private void Draw()
        {
            if (this.InvokeRequired)
            {
                if (dc == null)
                    dc = new DrawCallback(Draw);
                try
                {
                    this.BeginInvoke(dc);
                    return;
                }
                catch
                {
                }
            }
            else
            {
                Drawing();
            }
        }
        /// <summary>
        /// CheckTimeout runs on every tick, even while a repaint is still pending. The flag keeps a
        /// slow UI thread from collecting a backlog of queued draws.
        /// </summary>
        private void Timer_Elapsed(Object sender, ElapsedEventArgs e)
        {
            CheckTimeout();
            if (bTimerRunning)
                return;
            bTimerRunning = true;

            CalculateProgressBar();
            Draw();
        }

        /// <summary>
        /// Compares elapsed time in OLE Automation days with Timeout converted to days. 180 seconds
        /// gives 180 / 86400 ≈ 0.00208 days, which is three minutes. Runs on the timer thread:
        /// AsyncClose queues the close, and Dispose then blocks on Invoke until the UI thread
        /// finishes.
        /// </summary>
        private void CheckTimeout()
        {
            if (((DateTime.UtcNow.ToOADate() - dtTimeout.ToOADate()) < (Timeout / 86400.0)))
                return;

            if (bTimeoutReached)
                return;

            bTimeoutReached = true;
            try
            {
                AsyncClose();
                this.Dispose();
            }
            catch
            {
            }

        }

        /// <summary>
        /// Unsubscribes the handler and disposes the timer, then clears dc so that the next Draw
        /// builds a new delegate.
        /// </summary>
        private void DeInitTimer()
        {
            if (tmr == null)
                return;
            tmr.Enabled = false;
            tmr.Elapsed -= new ElapsedEventHandler(Timer_Elapsed);
            tmr.Dispose();
            tmr = null;
            dc = null;
            GC.WaitForPendingFinalizers();
            GC.Collect();
        }

        /// <summary>
        /// Determinate mode: width = (w - X) * percent / 100, truncated. A 512-pixel splash, X = 0
        /// and 40% give 204. Sliding mode: the segment moves 30 pixels per tick and wraps from past
        /// 512 back to -512. Crossing those 1024 pixels takes about 35 ticks, roughly 3.5 seconds.
        /// The height stays at 4 pixels.
        /// </summary>
        private void CalculateProgressBar()
        {
            try
            {
                if (progressBarPercentage >= 0)
                {
                    Int32 w = progressBarFixed;
                    if (this._splashImage != null)
                        w = this._splashImage.Width;
                    Int32 barWidth = (Int32)(((Double)(w - ProgressBarLocation.X)) * progressBarPercentage / 100.0);
                    this.progressBarSize = new Size(barWidth, progressBarSize.Height);
                    progressBarX = 0;
                }
                else
                {
                    progressBarX += 30;
                    if (progressBarX > progressBarFixed)
                        progressBarX = -progressBarFixed;
                    this.progressBarSize = new Size(progressBarFixed, progressBarSize.Height);
                }

                // The bar's X is measured from ProgressBarLocation.X, and any part that falls
                // outside the bitmap is clipped when drawn.
                this.progressBarArea = new Rectangle(progressBarX + ProgressBarLocation.X, ProgressBarLocation.Y, progressBarSize.Width, progressBarSize.Height);
            }
            catch
            {
            }
        }
        /// <summary>
        /// Determinate mode fills a solid rectangle. Sliding mode uses a horizontal gradient that
        /// is transparent at both ends and solid from 40% to 60% of the segment. The Color.Empty
        /// endpoints given to the brush are replaced by InterpolationColors.
        /// </summary>
        private void DrawProgressBar(Graphics g)
        {
            if (g == null)
                return;

            if (progressBarArea.IsEmpty)
                return;

            if (progressBarPercentage >= 0)
            {
                using (SolidBrush brush = new SolidBrush(ProgressBarColor))
                {
                    g.FillRectangle(brush, progressBarArea);
                }
            }
            else
            {
                ColorBlend cb = new ColorBlend();
                cb.Positions = new Single[] { 0.0f, 0.4f, 0.5f, 0.6f, 1.0f };
                cb.Colors = new Color[] { Color.Transparent, this.ProgressBarColor, ProgressBarColor, ProgressBarColor, Color.Transparent };

                using (LinearGradientBrush brush = new LinearGradientBrush(progressBarArea, Color.Empty, Color.Empty, LinearGradientMode.Horizontal))
                {
                    brush.InterpolationColors = cb;
                    g.FillRectangle(brush, progressBarArea);
                }
                cb = null;
            }
        }
        #endregion
        /// <summary>
        /// The CenterScreen start position set here is replaced by Manual in the constructor, which
        /// centres the window from the bitmap size.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // LayeredForm
            // 
            this.ClientSize = new System.Drawing.Size(284, 262);
            this.Name = "LayeredForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.LayeredForm_MouseDoubleClick);
            this.MouseDown += new System.Windows.Forms.MouseEventHandler(this.LayeredForm_MouseDown);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.LayeredForm_MouseMove);
            this.ResumeLayout(false);

        }

        #region ISplashForm Members

        /// <summary>
        /// COM calls can arrive on another thread, so this calls the Dispose override through
        /// Invoke, and the override then does the teardown on the UI thread.
        /// </summary>
        void ISplashForm.Dispose(bool disposing)
        {
            if (this.InvokeRequired)
                this.Invoke(new DisposeCallback(Dispose), new object[] { disposing });
            else
                Dispose(disposing);
        }

        #endregion
    }
}

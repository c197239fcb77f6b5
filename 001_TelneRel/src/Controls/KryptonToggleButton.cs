/*
 * A label-based WinForms control that draws a two-state switch beside its text and flips a boolean
 * state when the switch is clicked. ResizeControl and ResizeCursorArea turn the control size,
 * switch side and current state into a track rectangle and a cursor rectangle, and OnPaint and
 * CheckToggle both depend on them. A click goes through CheckToggle, which either flips the state
 * at once through ChangeToggle or queues SlideChangeToggle to move the cursor pixel by pixel
 * before flipping. ChangeToggle raises a cancelable CheckedChanging event first. Colors are read
 * from the current Krypton global palette and from the parent's background, and are refreshed when
 * the handle is created and when the palette changes.
 */
using System;
using System.Threading;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using TelneRel.Functions.SystemInfo;
using ComponentFactory.Krypton.Toolkit;
using ComponentFactory.Krypton.Navigator;


namespace TelneRel.Controls
{

    [DefaultEvent("CheckedChanged"), DefaultProperty("Text")]
    public class KryptonToggleButton : KryptonLabel
    {

        #region Delegates

        /// <summary>
        /// Lets SlideChangeToggle marshal itself from the thread-pool thread back onto the UI
        /// thread through Invoke.
        /// </summary>
        private delegate void SlideChangeToggleCallback(object stateInfo);

        #endregion


        #region Events

        /// <summary>
        /// Raised by the Toggled setter whenever the value actually changes, including changes made
        /// from code that skip CheckedChanging and CheckedChanged.
        /// </summary>
        public event EventHandler CheckStateChanged;
        /// <summary>
        /// Raised only on the click path, before the state changes; setting Cancel leaves the state
        /// as it is.
        /// </summary>
        public event CancelEventHandler CheckedChanging;
        /// <summary>
        /// Raised after a click-driven change, after CheckStateChanged has already fired from the
        /// setter.
        /// </summary>
        public event EventHandler CheckedChanged;

        #endregion


        #region Properties

        [Browsable(false)]
        public bool Toggled
        {
            get { return toggled; }
            set
            {
                // Returning early keeps events and relayout from firing when the value is
                // unchanged.
                if (toggled == value) return;

                toggled = value;
                if (CheckStateChanged != null) CheckStateChanged(this, EventArgs.Empty);

                // ResizeControl also recomputes the cursor rectangle, so the cursor moves to the
                // end that matches the new state.
                ResizeControl();
                Invalidate();
            }
        }

        public ToggleOrientation TogglePosition
        {
            get { return togglePosition; }
            set
            {
                if (togglePosition == value) return;

                togglePosition = value;

                ResizeControl();
                Invalidate();
            }
        }

        /// <summary>
        /// When true, CheckToggle acts on a click anywhere in the control instead of only on the
        /// free part of the track.
        /// </summary>
        public bool AutoCheck
        {
            get { return autoCheck; }
            set
            {
                if (autoCheck == value) return;

                autoCheck = value;
            }
        }

        /// <summary>
        /// None flips the state immediately; Slide animates the cursor first. The setter does not
        /// repaint.
        /// </summary>
        public ToggleAutomationMode AutomationMode
        {
            get { return automationMode; }
            set
            {
                if (automationMode == value) return;

                automationMode = value;
            }
        }

        public ToggleStyle Style
        {
            get { return style; }
            set
            {
                if (style == value) return;

                style = value;

                ResizeControl();
                Invalidate();
            }
        }

        #endregion


        #region Class variables

        /// <summary>
        /// Width of the switch track in pixels. GetPreferredSize adds this width, and OnPaint also
        /// uses it with Margin.Left to shift the label text.
        /// </summary>
        private Int32 widthStep = 26;

        /// <summary>
        /// Track height; the cursor is a square toggleHeight - 2 pixels wide, inset 1 pixel from
        /// the track edge.
        /// </summary>
        private Int32 toggleHeight = 12;

        /// <summary>
        /// Stays empty until ResizeControl runs, and OnPaint and CheckToggle do nothing while it is
        /// empty.
        /// </summary>
        private Rectangle toggleArea = Rectangle.Empty;

        private Rectangle toggleCursorArea = Rectangle.Empty;

        /// <summary>
        /// Moving copy of the cursor rectangle used during a slide; it is painted instead of
        /// toggleCursorArea whenever AutomationMode is not None.
        /// </summary>
        private Rectangle toggleSlideCursorArea = Rectangle.Empty;

        private Color toggleBackColor = Color.DarkGray;

        /// <summary>
        /// Stays empty when the parent is not one of the recognised Krypton containers, and in that
        /// case the strip beside a left switch is not filled.
        /// </summary>
        private Color toggleBackground = Color.Empty;

        private Color toggleCursorColor = Color.White;

        private Color toggleColorActive = Color.Lime;

        private Boolean toggled = false;

        private ToggleOrientation togglePosition = ToggleOrientation.Left;

        private Boolean autoCheck = false;

        private ToggleAutomationMode automationMode = ToggleAutomationMode.None;

        private ToggleStyle style = ToggleStyle.Square;

        #endregion


        #region Constructors/Destructors

        public KryptonToggleButton() : base()
        {
            automationMode = ToggleAutomationMode.None;
            style = ToggleStyle.Square;
            togglePosition = ToggleOrientation.Left;
            toggled = false;
            toggleColorActive = Color.Lime;
            toggleArea = Rectangle.Empty;
            toggleCursorArea = Rectangle.Empty;
            toggleSlideCursorArea = Rectangle.Empty;
            toggleBackColor = Color.DarkGray;
            toggleBackground = Color.Empty;
            toggleCursorColor = Color.White;

            // The palette event is static, so the handler is removed in Dispose and in the
            // finalizer to let the control be released.
            KryptonManager.GlobalPaletteChanged += KryptonManager_GlobalPaletteChanged;

            InitColors();
        }

        ~KryptonToggleButton()
        {
            KryptonManager.GlobalPaletteChanged -= KryptonManager_GlobalPaletteChanged;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) KryptonManager.GlobalPaletteChanged -= KryptonManager_GlobalPaletteChanged;
            base.Dispose(disposing);
        }

        #endregion


        #region Methods with Overrides

        /// <summary>
        /// Parent and size are normally known here, so colors and rectangles are recomputed from
        /// them.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            InitColors();
            ResizeControl();
        }

        protected override void OnPaletteChanged(EventArgs e)
        {
            base.OnPaletteChanged(e);
            InitColors();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            ResizeControl();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Graphics g = e.Graphics;
            if (g == null) return;

            GraphicsState gsave;

            try
            {
                if (TogglePosition == ToggleOrientation.Left)
                {
                    // For example, widthStep 26 plus Margin.Left 3 draws the label text 29 pixels
                    // to the right, leaving room for the switch.
                    Single shiftArea = widthStep + Margin.Left;

                    g.TranslateTransform(shiftArea, 0);
                    base.OnPaint(e);
                    // The transform is reset so that the strip and the switch are drawn at the
                    // untranslated origin.
                    g.ResetTransform();

                    if (!toggleBackground.IsEmpty)
                    {
                        using (SolidBrush b = new SolidBrush(toggleBackground))
                        {
                            g.FillRectangle(b, new RectangleF(0, 0, shiftArea, Height));
                        }
                    }
                }
                else
                {
                    base.OnPaint(e);
                }
            }
            catch
            {
            }

            // Nothing is drawn until ResizeControl has produced the rectangles.
            if (toggleArea.IsEmpty) return;
            if (toggleCursorArea.IsEmpty) return;

            gsave = null;

            try
            {
                // Saving the state and restoring it in finally keeps the smoothing and text hints
                // below from carrying over to later drawing on this Graphics.
                gsave = g.Save();
                if ((KryptonManager.CurrentGlobalPalette != null) && ((KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors) == false))
                {
                    g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit;
                    g.SmoothingMode = SmoothingMode.AntiAlias;
                }

                Rectangle cursorArea = automationMode == ToggleAutomationMode.None ? toggleCursorArea : toggleSlideCursorArea;
                Color areaColor = toggled ? toggleColorActive : toggleBackColor;

                if (style == ToggleStyle.Square)
                {

                    using (SolidBrush brushStateArea = new SolidBrush(areaColor))
                    {
                        g.FillRectangle(brushStateArea, toggleArea);
                    }

                    using (SolidBrush brushCursor = new SolidBrush(toggleCursorColor))
                    {
                        g.FillRectangle(brushCursor, cursorArea);
                    }
                }

                else if (style == ToggleStyle.Circle)
                {
                    using (SolidBrush brushStateArea = new SolidBrush(areaColor))
                    {
                        g.FillEllipse(brushStateArea,
                                      new Rectangle(toggleArea.X,
                                                    toggleArea.Y,
                                                    toggleArea.Height,
                                                    toggleArea.Height));
                    }

                    using (SolidBrush brushStateArea = new SolidBrush(areaColor))
                    {
                        g.FillEllipse(brushStateArea,
                                      new Rectangle(toggleArea.X + toggleArea.Width - toggleArea.Height,
                                                    toggleArea.Y,
                                                    toggleArea.Height,
                                                    toggleArea.Height));
                    }

                    using (SolidBrush brushStateArea = new SolidBrush(areaColor))
                    {
                        g.FillRectangle(brushStateArea,
                                        new Rectangle(toggleArea.X + toggleArea.Height / 2,
                                                      toggleArea.Y,
                                                      toggleArea.Width - toggleArea.Height,
                                                      toggleArea.Height));
                    }


                    using (SolidBrush brushCursor = new SolidBrush(toggleCursorColor))
                    {
                        g.FillEllipse(brushCursor, cursorArea);
                    }
                }
            }
            catch
            {
            }
            finally
            {
                if (gsave != null) g.Restore(gsave);
            }

            gsave = null;

            g = null;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            CheckToggle(e.Location);
        }

        #endregion


        #region Methods

        public override Size GetPreferredSize(Size proposedSize)
        {
            Size sizeControl = base.GetPreferredSize(proposedSize);

            // With AutoSize on, a base width of 60 becomes 86, which leaves room for the track
            // next to the text.
            if (AutoSize) sizeControl.Width += widthStep;

            return sizeControl;
        }

        private void ResizeControl()
        {
            // Centres the track vertically, one pixel high: a height of 20 with a toggleHeight of
            // 12 gives (20-12)/2-1 = 3.
            Int32 yRelative = (Height - toggleHeight) / 2 - 1;

            // On the right the track ends 3 pixels from the edge: a width of 100 puts it at X=71
            // through 97.
            toggleArea = (Int32)TogglePosition == (Int32)ToggleOrientation.Left ?
                             new Rectangle(0, yRelative, widthStep, toggleHeight) :
                             new Rectangle(Width - widthStep - 3, yRelative, widthStep, toggleHeight);

            ResizeCursorArea();
        }

        private void ResizeCursorArea()
        {
            Int32 yRelative = (Height - toggleHeight) / 2 - 1;

            // Left side, 26-pixel track: off gives X=1, on gives X=15 (ends at 25). Right side,
            // width 100: off gives X=72, on gives X=86. Each result sits 1 pixel inside its track
            // end.
            toggleCursorArea = (Int32)TogglePosition == (Int32)ToggleOrientation.Left ?
                                   (toggled ?
                                        new Rectangle(widthStep - toggleHeight + 1, yRelative + 1, toggleHeight - 2, toggleHeight - 2) :
                                        new Rectangle(1, yRelative + 1, toggleHeight - 2, toggleHeight - 2)) :
                                   (toggled ?
                                        new Rectangle(Width - toggleHeight - 2, yRelative + 1, toggleHeight - 2, toggleHeight - 2) :
                                        new Rectangle(Width - widthStep - 2, yRelative + 1, toggleHeight - 2, toggleHeight - 2));

            // Resetting the slide copy puts any finished or cancelled slide back at the resting
            // position.
            toggleSlideCursorArea = toggleCursorArea;
        }

        private void KryptonManager_GlobalPaletteChanged(object sender, EventArgs e)
        {
            InitColors();
        }

        /// <summary>
        /// The active track uses the checked standalone-button color, the inactive track uses the
        /// panel-client color, and the cursor uses the alternate-panel color.
        /// </summary>
        private void InitColors()
        {
            toggleBackground = GetParentBackcolor(Parent);
            toggleColorActive = KryptonManager.CurrentGlobalPalette.GetBackColor1(PaletteBackStyle.ButtonStandalone, PaletteState.CheckedNormal);
            toggleBackColor = KryptonManager.CurrentGlobalPalette.GetBackColor1(PaletteBackStyle.PanelClient, PaletteState.Normal);
            toggleCursorColor = KryptonManager.CurrentGlobalPalette.GetBackColor1(PaletteBackStyle.PanelAlternate, PaletteState.Normal);
        }

        /// <summary>
        /// The types are matched exactly with GetType, so a subclass of these containers falls
        /// through and returns Color.Empty.
        /// </summary>
        private Color GetParentBackcolor(Control parent)
        {
            Color result = Color.Empty;

            if (parent == null) return result;

            if (parent.GetType() == typeof(KryptonPanel))
            {
                KryptonPanel panel = parent as KryptonPanel;
                result = panel.StateCommon.GetBackColor1(PaletteState.Normal);
                panel = null;
 
                return result;
            }

            if (parent.GetType() == typeof(KryptonGroupBox))
            {
                KryptonGroupBox kryptonGroupBox = parent as KryptonGroupBox;
                result = kryptonGroupBox.StateCommon.Back.GetBackColor1(PaletteState.Normal);
                kryptonGroupBox = null;
  
                return result;
            }

            if (parent.GetType() == typeof(KryptonGroup))
            {
                KryptonGroup kryptonGroup = parent as KryptonGroup;
                result = kryptonGroup.StateCommon.Back.GetBackColor1(PaletteState.Normal);
                kryptonGroup = null;
 
                return result;
            }

            if (parent.GetType() == typeof(KryptonPage))
            {
                KryptonPage kryptonPage = parent as KryptonPage;
                result = kryptonPage.StateCommon.Back.GetBackColor1(PaletteState.Normal);
                kryptonPage = null;
   
                return result;
            }

            return result;
        }


        private void CheckToggle(Point location)
        {
            if (toggleArea.IsEmpty) return;
            if (toggleCursorArea.IsEmpty) return;

            // The non-short-circuit & and | evaluate every test. With a left switch that is off,
            // the cursor covers X 1 to 11, so a click at X=20 toggles and a click at X=5 does
            // nothing unless AutoCheck is set.
            if ((toggleArea.Contains(location) & (toggleCursorArea.Contains(location) == false)) | AutoCheck)
            {
                if (AutomationMode == ToggleAutomationMode.None)
                {
                    // A cancelled change puts the cursor back where the current state places it.
                    if (!ChangeToggle()) ResizeCursorArea();
                }
                else if (automationMode == ToggleAutomationMode.Slide)
                {
                    // The target state is captured now, and the slide stops once toggled reaches
                    // it.
                    ThreadPool.QueueUserWorkItem(SlideChangeToggle, !toggled);
                }
            }
        }

        private void SlideChangeToggle(Object stateInfo)
        {
            if (InvokeRequired)
            {
                // Invoke blocks the pool thread, and the loop below runs on the UI thread.
                Invoke(new SlideChangeToggleCallback(SlideChangeToggle), new Object[1] { stateInfo });
            }
            else
            {
                Boolean toggledArg = (Boolean)stateInfo;
                Int32 waitCounter = 3;
                // For a 26-pixel track and a 10-pixel cursor this gives 16, so the cursor makes 15
                // one-pixel moves and ChangeToggle runs on the 16th pass.
                Int32 maxStep = toggleArea.Width - toggleSlideCursorArea.Width;
                Boolean error = false;

                // If the state already matches the target, for example after a change made from
                // code, the loop does not run.
                while (toggledArg != toggled)
                {
                    Int32 newXCursor = toggledArg ? toggleSlideCursorArea.X + 1 : toggleSlideCursorArea.X - 1;
                    maxStep--;
                    if (maxStep < 1)
                    {
                        // A successful ChangeToggle flips toggled, which ends the loop, and resets
                        // the slide rectangle to the final position.
                        error = !ChangeToggle();
                        if (error) break;
                    }
                    else
                    {
                        toggleSlideCursorArea.X = newXCursor;
                    }
                    Invalidate(toggleArea);
                    // The delay starts at 13 ms and drops by 1 ms on each pass.
                    LibSystem.ShortWaitMsec(10 + waitCounter);
                    waitCounter--;
                }

                // After a cancel, the cursor jumps back to the position of the unchanged state.
                if (error) ResizeCursorArea();
            }
        }

        /// <summary>
        /// Runs in this order: CheckedChanging (which can cancel), then the Toggled setter
        /// (CheckStateChanged, relayout, repaint), then CheckedChanged. It returns false only when
        /// a handler cancels.
        /// </summary>
        private Boolean ChangeToggle()
        {
            if (CheckedChanging != null)
            {
                CancelEventArgs property = new CancelEventArgs();
                CheckedChanging(this, property);
                if (property.Cancel) return false;
            }

            Toggled = !toggled;
            if (CheckedChanged != null) CheckedChanged(this, EventArgs.Empty);
            ResizeCursorArea();

            return true;
        }

        #endregion

    }

}

/*
 * A Windows Forms user control that shows a digital date and time display by handing all state and
 * drawing to a DateTimeClock held in dc. Each designer property reads from and writes to dc, and
 * every setter calls Invalidate so the next OnPaint draws the new value. The constructor creates
 * dc; paint, resize and font changes forward to it; Dispose releases it through DeInit. While dc
 * is null, getters return fixed defaults and setters do nothing.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.Controls.Oxygen
{
    #region Control

    /// <summary>
    /// The designer, toolbox bitmap and default property attributes only affect design-time
    /// behaviour; runtime drawing is done by OnPaint.
    /// </summary>
    [Serializable]
    [Designer(typeof(DigitalDateTimeClockDesigner))]
    [ToolboxBitmap(typeof(System.Windows.Forms.Timer))]
	[DefaultProperty("Name")]
    public class DigitalDateTimeClock : UserControl, IBackColor
    {
        #region Public Properties
        [Category("Clock"), Description("Gets or sets the clock style.")]
        public ClockStyle ClockStyle
        {
            get
            {
                // dc is null before the constructor assigns it and after DeInit clears it, so each
                // getter returns a fixed default instead of throwing.
                if (dc == null) return ClockStyle.SingleStyle;
                return dc.ClockStyle;
            }
            set
            {
                if (dc == null) return;
                // Invalidate queues a repaint; without it the control would keep showing the old
                // style until something else redraws it.
                dc.ClockStyle = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// FileNameEditor lets the property grid pick the path through a file-open dialog instead
        /// of typing it.
        /// </summary>
        [Editor(typeof(System.Windows.Forms.Design.FileNameEditor),
               typeof(System.Drawing.Design.UITypeEditor))]
        [Category("Clock"), Description("Gets or sets the clock image path.")]
        public string ImagePath
        {
            get
            {
                if (dc == null) return string.Empty;
                return dc.ImagePath;
            }
            set
            {
                if (dc == null) return;
                dc.ImagePath = value;
                this.Invalidate();
            }
        }

        [Category("Clock"), Description("Gets or sets whether the clock image is visible.")]
        public bool ImageVisible
        {
            get
            {
                if (dc == null) return false;
                return dc.ImageVisible;
            }
            set
            {
                if (dc == null) return;
                dc.ImageVisible = value;
                this.Invalidate();
            }
        }

        [Category("Clock"), Description("Gets or sets the clock text time color.")]
        public Color ColorTextTime
        {
            get
            {
                if (dc == null) return Color.White;
                return dc.ColorTextTime;
            }
            set
            {
                if (dc == null) return;
                dc.ColorTextTime = value;
                this.Invalidate();
            }
        }

        [Category("Clock"), Description("Gets or sets the clock text date color.")]
        public Color ColorTextDate
        {
            get
            {
                if (dc == null) return Color.White;
                return dc.ColorTextDate;
            }
            set
            {
                if (dc == null) return;
                dc.ColorTextDate = value;
                this.Invalidate();
            }
        }

        [Category("Clock"), Description("Gets or sets the clock seconds.")]
        public Color ColorSeconds
        {
            get
            {
                if (dc == null) return Color.White;
                return dc.ColorSeconds;
            }
            set
            {
                if (dc == null) return;
                dc.ColorSeconds = value;
                this.Invalidate();
            }
        }

        [Category("Clock"), Description("Gets or sets the clock five seconds.")]
        public Color ColorFiveSeconds
        {
            get
            {
                if (dc == null) return Color.Yellow;
                return dc.ColorFiveSeconds;
            }
            set
            {
                if (dc == null) return;
                dc.ColorFiveSeconds = value;
                this.Invalidate();
            }
        }

        [Category("Clock"), Description("Gets or sets the clock datetime value.")]
        public DateTime Datetime
        {
            get
            {
                // With no clock object this returns the current time, so two reads can give
                // different values.
                if (dc == null) return DateTime.Now;
                return dc.Datetime;
            }
            set
            {
                if (dc == null) return;
                dc.Datetime = value;
                this.Invalidate();
            }
        }


        [Category("Clock"), Description("Gets or sets the clock long time pattern.")]
        public string LongTimePattern
        {
            get
            {
                // The fallback patterns are standard custom .NET format strings, e.g. 24-hour time
                // and month/day/year.
                if (dc == null) return "HH:mm:ss";
                return dc.LongTimePattern;
            }
            set
            {
                if (dc == null) return;
                dc.LongTimePattern = value;
                this.Invalidate();
            }
        }

        [Category("Clock"), Description("Gets or sets the clock short date pattern.")]
        public string ShortDatePattern
        {
            get
            {
                if (dc == null) return "MM/dd/yyyy";
                return dc.ShortDatePattern;
            }
            set
            {
                if (dc == null) return;
                dc.ShortDatePattern = value;
                this.Invalidate();
            }
        }

        #endregion
        #region Construction
        /// <summary>
        /// Owns the clock object that holds every property value and does the drawing; only DeInit
        /// releases it.
        /// </summary>
        private DateTimeClock dc = null;
        private System.ComponentModel.IContainer components = null;

        public DigitalDateTimeClock()
        {
            InitializeComponent();
            this.BackColor = System.Drawing.Color.Black;
            // Double buffering draws each paint offscreen before showing it, which reduces flicker
            // on frequent repaints.
            this.DoubleBuffered = true;

            // The clock receives a Graphics created from this control's window when it is
            // constructed.
            dc = new DateTimeClock(this.CreateGraphics());
            // Only the name and style follow the control font; the size is always 10, so a
            // 12-point bold font becomes 10-point bold.
            dc.Font = new Font(this.Font.Name, 10, this.Font.Style);
            
            // Gives the clock the starting size, since OnResize may not run until the size
            // changes.
            dc.Resize(this.Size);
        }
        
        #endregion
        #region private methods
        /// <summary>
        /// Keeps the clock font in step with the control font, using the same fixed 10-point size
        /// as the constructor.
        /// </summary>
        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            if (dc == null) return;
            dc.Font = new Font(this.Font.Name, 10, this.Font.Style);
        }

        /// <summary>
        /// All drawing is left to the clock using the Graphics for this paint.
        /// </summary>
        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            if (dc == null) return;
            dc.Paint(e.Graphics);
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (dc == null) return;
            dc.Resize(this.Size);
            // After resizing the clock, invalidating forces a full redraw at the new size.
            this.Invalidate();
        }

        /// <summary>
        /// Clearing dc after Dispose makes repeat calls no-ops and sends the properties to their
        /// fallback values.
        /// </summary>
        private void DeInit()
        {
            if (dc == null) return;
            dc.Dispose();
            dc = null;
        }

        protected override void Dispose(bool disposing)
        {
            // The components container is released only when disposing is true.
            if (disposing && (components != null)) { components.Dispose(); }
            // DeInit runs whether or not disposing is true, so the clock is released on both
            // paths.
            DeInit();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        }
        #endregion
    }
    #endregion
}

/*
 * Hosts a TelneRel.AnalogMeter drawing object (vu) inside a WinForms user control. Every property
 * forwards to vu and returns a default while vu is null. The Level setter records the requested
 * value in _currentLevel. When tmrLevel is off, the value goes straight to vu. When tmrLevel is
 * on, its tick moves vu.Level toward the target in steps. tmrPeak holds a new peak for Peakms and
 * then drops it back to the displayed level. Painting takes its font and antialiasing choice from
 * the Krypton global palette, and the control's height is kept at half its width.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    /// <summary>
    /// Wraps a TelneRel.AnalogMeter: every property forwards to vu, and two WinForms timers drive
    /// the peak hold and the smoothed needle.
    /// </summary>
    [Designer(typeof(TelneRel.Controls.AnalogMeterDesigner))]
	public class AnalogMeter : UserControl
	{
		#region Variables

		/// <summary>
		/// Fetched lazily on the first paint; ChangePalette and Dispose unhook its PalettePaint
		/// handler.
		/// </summary>
		IPalette _palette;
		TelneRel.AnalogMeter vu;
		protected System.Windows.Forms.Timer tmrPeak;
		protected System.Windows.Forms.Timer tmrLevel;
		/// <summary>
		/// Target level requested through Level; vu.Level is the displayed level, which lags behind
		/// while tmrLevel animates.
		/// </summary>
		int _currentLevel = 0;
		/// <summary>
		/// Time of the last animation step, as an OLE Automation date (days), compared in
		/// tmrLevel_Tick.
		/// </summary>
		double dLastTick = 0; 
		#endregion Variables
		#region Properties




        public override System.Drawing.Font Font { get { if (vu == null) return null; else return vu.Font; } set { if (vu == null) return; vu.Font = value; } }
        public override System.Drawing.Color BackColor { get { if (vu == null) return Color.Empty; else return vu.Backcolor; } set { if (vu == null) return; vu.Backcolor = value; } }
        public override System.Drawing.Color ForeColor { get { if (vu == null) return Color.Empty; else return vu.Forecolor; } set { if (vu == null) return; vu.Forecolor = value; } }

		[System.ComponentModel.Category("Analog Meter")]
		[Description("Text (max 10 letters)")]
        public string MeterUnit { get { if (vu == null) return string.Empty; else return vu.MeterUnit; } set { if (vu == null) return; if (value.Length < 11) vu.MeterUnit = value; this.Invalidate(); } }
        [System.ComponentModel.Category("Analog Meter")]
		[Description("Show textvalues in dial")]
        public bool ShowTextInDial { get { if (vu == null) return false; else return vu.ShowTextInDial; } set { if (vu == null) return; vu.ShowTextInDial = value; this.Invalidate(); } }
        [System.ComponentModel.Category("Analog Meter")]
        [Description("Only show the Analog Dial Panel (Sets BackColor to DialBackColor so antialias won't look bad)")]
        public bool ShowDialOnly { get { if (vu == null) return false; else return vu.ShowDialOnly; } set { if (vu == null) return; vu.ShowDialOnly = value; this.Invalidate(); } }
        [System.ComponentModel.Category("Analog Meter")]
        [Description("Color on dial background")]
        public Color DialBackground { get { if (vu == null) return Color.Empty; else return vu.DialBackground; } set { if (vu == null) return; vu.DialBackground = value; this.Invalidate(); } }
        [System.ComponentModel.Category("Analog Meter")]
        [Description("Color on Value < 0")]
        public Color DialTextNegative { get { if (vu == null) return Color.Empty; else return vu.DialTextNegative; } set { if (vu == null) return; vu.DialTextNegative = value; this.Invalidate(); } }
        [System.ComponentModel.Category("Analog Meter")]
        [Description("Color on Value = 0")]
        public Color DialTextZero { get { if (vu == null) return Color.Empty; else return vu.DialTextZero; } set { if (vu == null) return; vu.DialTextZero = value; this.Invalidate(); } }
        [System.ComponentModel.Category("Analog Meter")]
        [Description("Color on Value > 0")]
        public Color DialTextPositive { get { if (vu == null) return Color.Empty; else return vu.DialTextPositive; } set { if (vu == null) return; vu.DialTextPositive = value; this.Invalidate(); } }
        [System.ComponentModel.Category("Analog Meter")]
        [Description("Color on needle")]
        public Color NeedleColor { get { if (vu == null) return Color.Empty; else return vu.NeedleColor; } set { if (vu == null) return; vu.NeedleColor = value; this.Invalidate(); } }
        [System.ComponentModel.Category("Analog Meter")]
        [Description("Color on Peak needle")]
        public Color PeakNeedleColor { get { if (vu == null) return Color.Empty; else return vu.PeakNeedleColor; } set { if (vu == null) return; vu.PeakNeedleColor = value; this.Invalidate(); } }

		[System.ComponentModel.Category("VU Meter")]
		[Description("Display value in analog or logarithmic scale")]
        public TelneRel.MeterScale MeterScale { get { if (vu == null) return TelneRel.MeterScale.Analog; else return vu.MeterScale; } set { if (vu == null) return; vu.MeterScale = value; this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter")]
		[Description("Led height (1 to 72 pixels)")]
        public int LedHeight { get { if (vu == null) return 0; else return vu.LedHeight; } set { if (vu == null) return; vu.LedHeight = value; CalcSize(); this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter")]
		[Description("Min value")]
        public int LevelMin { get { if (vu == null) return 0; else return vu.LevelMin; } set { if (vu == null) return; vu.LevelMin = value; PeakLevel = value; this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter")]
		[Description("Max value")]
        public int LevelMax { get { if (vu == null) return 0; else return vu.LevelMax; } set { if (vu == null) return; vu.LevelMax = value; this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter")]
		[Description("The peak level shown (between Min and Max)")]
        public int PeakLevel { get { if (vu == null) return 0; else return vu.PeakLevel; } set { if (vu == null) return; vu.PeakLevel = value; this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter")]
		[Description("The level shown (between Min and Max)")]
        public int Level { get { if (vu == null) return 0; else return vu.Level; } set { 
            if (vu == null) return; 
            // An unchanged value returns early, so a repeated Level does not restart the peak
            // hold.
            if (_currentLevel == value) return;
            _currentLevel = value;
            // With no animation timer, or with it disabled (Levelms 0), the level is shown at
            // once; otherwise tmrLevel_Tick steps vu.Level toward _currentLevel.
            if (tmrLevel == null ) vu.Level = _currentLevel; else if(!tmrLevel.Enabled) vu.Level = _currentLevel;
            // Compares the displayed level, so during animation a rise may not register as a peak
            // until the displayed needle passes the old peak.
            if ((vu.Level > vu.PeakLevel) && (vu.PeakHold))
            {
                // Stopping and starting tmrPeak restarts the hold period, so the peak stays for a
                // full Peakms after the latest new high.
                vu.PeakLevel = _currentLevel; if (tmrPeak != null)
                { tmrPeak.Stop(); tmrPeak.Start(); }
            }
            this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter")]
		[Description("How many mS to hold peak indicator (50 to 10000mS)")]
        public int Peakms { get { if (vu == null) return 0; else return vu.Peakms; } set { if (vu == null) return; vu.Peakms = value; if (tmrPeak != null) tmrPeak.Interval = vu.Peakms; this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter")]
        [Description("How many mS to linear grow level indicator (0-off and 33 to 500mS)")]
        public int Levelms { get { if (vu == null) return 0; else return vu.Levelms; }
            set
            {
                if (vu == null) return; vu.Levelms = value;
                // Zero switches animation off, so later Level writes go directly to vu.
                if (value == 0)
                {
                    if (tmrLevel != null) tmrLevel.Enabled = false;
                }
                else
                {
                    // Any non-zero value turns on the 17 ms animation timer; Levelms itself sets
                    // how often a step is taken.
                    if (tmrLevel != null) tmrLevel.Enabled = true;
                }
                this.Invalidate();
            }
        }
		[System.ComponentModel.Category("VU Meter")]
		[Description("Use peak indicator")]
        public bool PeakHold { get { if (vu == null) return false; else return vu.PeakHold; } set { if (vu == null) return; vu.PeakHold = value; this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter - Colors")]
		[Description("Normal of Colors")]
        public Color ColorNormal { get { if (vu == null) return Color.Empty; else return vu.ColorNormal; } set { if (vu == null) return; vu.ColorNormal = value; } }
		[System.ComponentModel.Category("VU Meter - Colors")]
		[Description("Limit of Colors")]
        public Color ColorLimit { get { if (vu == null) return Color.Empty; else return vu.ColorLimit; } set { if (vu == null) return; vu.ColorLimit = value; } }
		[System.ComponentModel.Category("VU Meter - Colors")]
		[Description("Peak of Colors")]
        public Color ColorPeak { get { if (vu == null) return Color.Empty; else return vu.ColorPeak; } set { if (vu == null) return; vu.ColorPeak = value; } }
        public int StartLimit { get { if (vu == null) return 0; else return vu.StartLimit; } set { if (vu == null) return; vu.StartLimit = value; this.Invalidate(); } }
        public int StartPeak { get { if (vu == null) return 0; else return vu.StartPeak; } set { if (vu == null) return; vu.StartPeak = value; this.Invalidate(); } }
		[System.ComponentModel.Category("VU Meter - Colors")]
		[Description("Brigthness of Colors")]
        public double Brigthness { get { if (vu == null) return 0; else return vu.Brigthness; } set { if (vu == null) return; vu.Brigthness = value; this.Invalidate(); } }
		#endregion Properties

		#region Overridden Events

        protected override void OnPaint(PaintEventArgs e)
		{
			if (vu == null) return;
			// The palette is fetched on first paint; if none is available, nothing is drawn.
			if (_palette == null ) ChangePalette();
			if (_palette == null ) return;
			// Antialiasing and ClearType text are used only when the palette is not in
			// system-colors mode; a failure here is written to the console, and drawing still goes
			// ahead.
			if (!_palette.ColorTable.UseSystemColors)
			{
				try
				{
					e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
					e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
				}
				catch (Exception ee)
				{
					Console.Write( ee.Message );
				}
				
			}               

			vu.Draw(e.Graphics, this.Bounds );
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			CalcSize();
			base.OnResize(e);
			this.Invalidate();
		}
		
		#endregion Overridden Events

		#region Events

		/// <summary>
		/// Runs once the hold time has passed since the last new peak; the timer stays off until
		/// the Level setter first starts it.
		/// </summary>
		private void tmrPeak_Tick(object sender, EventArgs e)
		{
			if (vu == null) return;
			if (tmrPeak == null) return;
			
			// Stopped during the update and started again afterward, so a peak raised later must
			// still wait a full interval.
			tmrPeak.Stop();
			// Drops the peak marker to the current displayed level, and CalcLevels recalculates
			// vu's state for the new peak.
			vu.PeakLevel = vu.Level;
			vu.CalcLevels();
			
			this.Invalidate();
			tmrPeak.Start();
		}
		
		private void tmrLevel_Tick(object sender, EventArgs e)
		{
			if ( vu == null ) return;
			if ( tmrLevel == null ) return;
			// Fires every 17 ms but steps only after Levelms has elapsed; Levelms is converted to
			// days (86,400,000 ms per day) to match ToOADate, so Levelms 100 means about one step
			// per 100 ms.
			if ( ( DateTime.UtcNow.ToOADate() - dLastTick) > ( vu.Levelms / (3600*24*1000.0) ) )
			{
                dLastTick = DateTime.UtcNow.ToOADate();
                // Step size scales with the range and Levelms using integer division, with at
                // least 1; for example, range 0 to 100 with Levelms 100 gives 10000 / 350 = 28.
                int Step = Math.Max ( 1, System.Convert.ToInt32 ( ((vu.LevelMax - vu.LevelMin) * Levelms / 350)));
                // Moves toward the target without overshooting: from 90 toward 100 with step 28,
                // the level is set to 100 instead of 118.
                if ( _currentLevel > vu.Level )
                    if ( vu.Level + Step > _currentLevel  ) vu.Level = _currentLevel; else vu.Level += Step;
                else if ( _currentLevel < vu.Level )
                    if ( vu.Level - Step < _currentLevel  ) vu.Level = _currentLevel; else vu.Level -= Step;
    			this.Invalidate();
			}

		}

		private void CalcSize()
		{
			// Height is half the width, truncated; for example, width 201 gives height 100.
			this.Size = new Size ( this.Width, (int)(this.Width * 0.5) );
		}

		#endregion Events

		#region Init

		public AnalogMeter()
		{
			this.Name = "AnalogMeter";
			// Runs before vu exists, so the LedHeight path and this call both use only the
			// control's own width.
			CalcSize();
		    // Double buffering with all painting in WM_PAINT avoids flicker when the meter is
		    // invalidated at the animation rate.
		    SetStyle(ControlStyles.DoubleBuffer, true);
		    SetStyle(ControlStyles.UserPaint, true);
		    SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			vu = new TelneRel.AnalogMeter();
			tmrPeak = new System.Windows.Forms.Timer();
            // The peak interval starts at vu's default Peakms; both timers start disabled.
            tmrPeak.Interval = vu.Peakms;
            tmrPeak.Enabled = false;
            tmrPeak.Tick += new System.EventHandler(this.tmrPeak_Tick);
			tmrLevel = new System.Windows.Forms.Timer();
			// About 60 ticks per second, giving a smooth needle when Levelms is enabled.
			tmrLevel.Interval = 17;
			tmrLevel.Enabled = false;
			tmrLevel.Tick += new System.EventHandler(this.tmrLevel_Tick);
			            
		}

		#endregion Init

		#region Overridden Methods

        private void ChangePalette()
        {
            if (_palette != null)
            {
                // The handler is removed from the old palette before the new one is taken, so a
                // repeated call does not attach it twice.
                _palette.PalettePaint -= new System.EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);
            }

            _palette = KryptonManager.CurrentGlobalPalette;

            if (_palette != null)
            {
                _palette.PalettePaint += new System.EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);
            }
            
            // The meter font comes from the palette's LabelSmaller content style in the Normal
            // state.
            vu.Font = _palette.GetContentLongTextFont(PaletteContentStyle.LabelSmaller, PaletteState.Normal );

            
            // Force a redraw to pick up the changes
            Invalidate();
        }

       

        private void OnGlobalPaletteChanged(object sender, EventArgs e)
        {
            // Use the change in the global palette as a trigger to reapply our,
            // potentially changed, global overrides
            ChangePalette();
        }

        /// <summary>
        /// A palette repaint request simply redraws the meter.
        /// </summary>
        private void OnPalettePaint(object sender, PaletteLayoutEventArgs e)
        {
            Invalidate();
        }


		/// <summary>
		/// Each timer is disabled, unhooked, disposed and nulled; the tick handlers and the Level
		/// setter check for null and skip timer work afterward.
		/// </summary>
		private void DisposeTimer()
		{
			if ( tmrLevel != null )
			{
				tmrLevel.Enabled = false;
				tmrLevel.Tick -= new System.EventHandler(this.tmrLevel_Tick);
				tmrLevel.Dispose();
				tmrLevel = null;
			}

			if ( tmrPeak != null )
			{
				tmrPeak.Enabled = false;
				tmrPeak.Tick -= new System.EventHandler(this.tmrPeak_Tick);
				tmrPeak.Dispose();
				tmrPeak = null;
			}
		}
		

		protected override void Dispose(bool disposing)
		{
			// Timers are torn down first so that no tick runs against vu after it is disposed.
			DisposeTimer();
			if ( vu != null) 
			{
				vu.Dispose();
				// With vu null, every property getter returns its default and every setter does
				// nothing.
				vu = null;
			}
			if ( _palette != null ) 
			{
				_palette.PalettePaint -= new System.EventHandler<PaletteLayoutEventArgs>(OnPalettePaint);
				_palette = null;   
			}
            KryptonManager.GlobalPaletteChanged -= new EventHandler(OnGlobalPaletteChanged);
			base.Dispose(disposing);
		}



		#endregion Overridden Methods
    }
}

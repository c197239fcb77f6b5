/*
 * Pops up a small tool window holding a horizontal slider, 0 to 10 starting at 5, and exposes its
 * range, step and value as properties that forward to the control and do nothing before it exists.
 * Each slider change or mouse entry writes the current time into the inherited dtTimer, so the
 * base auto-close countdown restarts while the user works with it, and changes are passed on
 * through OnValueChange. A key press closes the form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using TelneRel.Controls;

using TelneRel.Forms.Controls.Slider;

namespace TelneRel.Forms
{
    public class FormSlider : FormProperty
    {
        private TelneRel.Forms.Controls.Slider.Slider slider;

        private KryptonBasicPanel pnlSlider;



        public int Value
        {
            get
            {
                if (slider == null) return 0;
                return slider.Value;
            }
            set
            {
                if (slider == null) return;

                // Values outside Minimum..Maximum are dropped rather than clamped, as is a value
                // equal to the current one.
                if (value < slider.Minimum | value > slider.Maximum) return;
                if (slider.Value == value) return;
                slider.Value = value;

                Invalidate();
            }
        }

        public int Minimun
        {
            get
            {
                if (slider == null) return 0;
                return slider.Minimum;
            }
            set
            {
                if (slider == null) return;

                // A minimum above the maximum collapses the range: with Maximum 10, setting 15
                // makes Minimum 10 and moves Value to 10.
                if (value > slider.Maximum)
                {
                    value = slider.Maximum;
                    slider.Value = value;
                }

                slider.Minimum = value;
                Invalidate();
            }
        }

        public int Maximun
        {
            get
            {
                if (slider == null) return 0;
                return slider.Maximum;
            }
            set
            {
                if (slider == null) return;

                // Mirror of Minimun: with Minimum 0, setting -4 makes Maximum 0 and moves Value to
                // 0.
                if (value < slider.Minimum)
                {
                    value = slider.Minimum;
                    slider.Value = value;
                }

                slider.Maximum = value;
                Invalidate();
            }
        }

        public int Increment
        {
            get
            {
                if (slider == null) return 0;
                return slider.SmallChange;
            }
            set
            {
                if (slider == null) return;

                if (value == slider.SmallChange) return;
                slider.SmallChange = value;

                Invalidate();
            }
        }

        public bool HideTick
        {
            get
            {
                if (slider == null) return false;
                return slider.HideTick;
            }
            set
            {
                if (slider == null) return;

                slider.HideTick = value;
            }
        }

        public event OnValueChangeEventHandler OnValueChange;

        public delegate void OnValueChangeEventHandler(SliderEventArgs e);

        private System.ComponentModel.IContainer components = null;

        public FormSlider()
        {
            InitializeComponent();
            InitializeLanguage();

            // These run after InitializeComponent because slider is created there.
            slider.MouseEnter += Slider_MouseEnter;
            slider.HideTick = true;
            slider.SmallChange = 1;
        }

        void InitializeLanguage()
        {
            
        }

        private void FormSlider_KeyPress(object sender, KeyPressEventArgs e)
        {
            FormOnClose();
        }

        /// <summary>
        /// Restarts the base idle countdown so the form stays open while the value is being
        /// changed, then forwards the args unchanged.
        /// </summary>
        private void Slider_ValueChanged(TelneRel.Forms.Controls.Slider.Slider sender, SliderEventArgs e)
        {
            dtTimer = DateTime.UtcNow.ToOADate();

            if (OnValueChange != null) OnValueChange(e);
        }

        /// <summary>
        /// Hovering also counts as activity for the countdown.
        /// </summary>
        private void Slider_MouseEnter(object sender, EventArgs e)
        {
            dtTimer = DateTime.UtcNow.ToOADate();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.slider = new TelneRel.Forms.Controls.Slider.Slider();
            this.pnlSlider = new TelneRel.Controls.KryptonBasicPanel();
            ((System.ComponentModel.ISupportInitialize)(this.pnlSlider)).BeginInit();
            this.pnlSlider.SuspendLayout();
            this.SuspendLayout();
            // 
            // slider
            // 
            this.slider.BackColor = System.Drawing.Color.Transparent;
            this.slider.Dock = System.Windows.Forms.DockStyle.Fill;
            this.slider.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.slider.HideTick = true;
            this.slider.Location = new System.Drawing.Point(3, 3);
            this.slider.Maximum = 10;
            this.slider.Minimum = 0;
            this.slider.MinimumSize = new System.Drawing.Size(16, 16);
            this.slider.Name = "slider";
            this.slider.OnMovingValueChanges = true;
            this.slider.Orientation = TelneRel.ENUM_ORIENTATION.Horizontal;
            this.slider.Size = new System.Drawing.Size(192, 18);
            this.slider.SmallChange = 1;
            this.slider.TabIndex = 0;
            this.slider.Value = 5;
            this.slider.ValueChanged += new TelneRel.Forms.Controls.Slider.Slider.ValueChangedEventHandler(this.Slider_ValueChanged);
            // 
            // pnlSlider
            // 
            this.pnlSlider.BackColor = System.Drawing.Color.Transparent;
            this.pnlSlider.BorderWidth = 1;
            this.pnlSlider.Controls.Add(this.slider);
            this.pnlSlider.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlSlider.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.pnlSlider.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;
            this.pnlSlider.IsBorderAlternative = false;
            this.pnlSlider.IsTextAlternative = false;
            this.pnlSlider.Location = new System.Drawing.Point(0, 0);
            this.pnlSlider.Name = "pnlSlider";
            this.pnlSlider.Padding = new System.Windows.Forms.Padding(3);
            this.pnlSlider.Size = new System.Drawing.Size(198, 24);
            this.pnlSlider.TabIndex = 1;
            this.pnlSlider.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.pnlSlider.TextValue = null;
            // 
            // FormSlider
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(198, 24);
            this.ControlBox = false;
            this.Controls.Add(this.pnlSlider);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.KeyPreview = true;
            this.Name = "FormSlider";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormSlider_KeyPress);
            ((System.ComponentModel.ISupportInitialize)(this.pnlSlider)).EndInit();
            this.pnlSlider.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}

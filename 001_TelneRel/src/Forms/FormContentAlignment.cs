/*
 * Shows a borderless 100×100 form filled by an alignment picker and closes it through
 * FormProperty's close path as soon as the user picks an alignment, so the caller reads Alignment
 * after the form closes; it also inherits the base class's idle-timeout and key-press closing.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using TelneRel.Controls;
using TelneRel.Forms.Controls.Slider;
namespace TelneRel.Forms
{
    public class FormContentAlignment : FormProperty
    {
        private KryptonAlignmentPanel pnlAlignment;

        /// <summary>
        /// Forwards to the picker panel; before the panel exists the getter reports MiddleCenter
        /// and the setter does nothing.
        /// </summary>
        public ContentAlignment Alignment
        {
            get
            {
                if(pnlAlignment == null) return ContentAlignment.MiddleCenter;
                return pnlAlignment.ContentAlignment;
            }
            set
            {
                if(pnlAlignment == null) return;
                pnlAlignment.ContentAlignment = value;
            }
        }

        private IContainer components = null;

        public FormContentAlignment()
        {
            InitializeComponent();
            InitializeLanguage();
        }

        void InitializeLanguage()
        {
            
        }

        private void pnlAlignment_OnAlignmentChanged(ContentAlignment e)
        {
            FormOnClose();
        }

        protected override void Dispose(bool disposing)
        {
            if(disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.pnlAlignment = new KryptonAlignmentPanel();
            ((System.ComponentModel.ISupportInitialize)(this.pnlAlignment)).BeginInit();
            this.SuspendLayout();
            // 
            // pnlAlignment
            // 
            this.pnlAlignment.BackColor = System.Drawing.Color.Transparent;
            this.pnlAlignment.BorderWidth = 1;
            this.pnlAlignment.ContentAlignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.pnlAlignment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlAlignment.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.pnlAlignment.GradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical;
            this.pnlAlignment.IsBorderAlternative = false;
            this.pnlAlignment.IsTextAlternative = false;
            this.pnlAlignment.Location = new System.Drawing.Point(0, 0);
            this.pnlAlignment.Name = "pnlAlignment";
            this.pnlAlignment.Size = new System.Drawing.Size(100, 100);
            this.pnlAlignment.TabIndex = 0;
            this.pnlAlignment.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.pnlAlignment.TextValue = null;
            this.pnlAlignment.OnAlignmentChanged += new KryptonAlignmentPanel.OnAlignmentChangedEventHandler(this.pnlAlignment_OnAlignmentChanged);
            // 
            // FormContentAlignment
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(100, 100);
            this.ControlBox = false;
            this.Controls.Add(this.pnlAlignment);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "FormContentAlignment";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            ((System.ComponentModel.ISupportInitialize)(this.pnlAlignment)).EndInit();
            this.ResumeLayout(false);

        }
    }
}

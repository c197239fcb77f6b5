/*
 * Always-on-top Krypton dialog without a control box that shows a PIN under a line asking the user
 * to enter it on their device. Its OK button closes it with DialogResult.OK. Callers set PIN
 * before showing it; the property reads and writes the label's text.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace LineWrapper {
    public class PinMessage : KryptonForm {
        #region Properties

        public string PIN {
            get {
                // Returns an empty string instead of throwing when the label does not exist.
                if (this.lblPIN == null) return string.Empty;
                return this.lblPIN.Text;
            }
            set {
                if (this.lblPIN == null) return;
                this.lblPIN.Text = value;
            }
        }

        #endregion

        /// Required designer variable.
        private System.ComponentModel.IContainer components = null;
        internal KryptonPanel pmlMain;
        internal KryptonButton cmdOK;
        private KryptonLabel lblPIN;
        private KryptonLabel lblMessage;
        
        #region Constructors

        public PinMessage() {
            InitializeComponent();
            // Set after the designer code, so the dialog stays above other windows.
            this.TopMost = true;
        }

        #endregion

        #region Overrides

        /// Clean up any resources being used.
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        private void InitializeComponent() {
            this.pmlMain = new KryptonPanel();
            this.lblPIN = new KryptonLabel();
            this.lblMessage = new KryptonLabel();
            this.cmdOK = new KryptonButton();
            ((System.ComponentModel.ISupportInitialize)(this.pmlMain)).BeginInit();
            this.pmlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // pmlMain
            // 
            this.pmlMain.Controls.Add(this.lblPIN);
            this.pmlMain.Controls.Add(this.lblMessage);
            this.pmlMain.Controls.Add(this.cmdOK);
            this.pmlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pmlMain.Location = new System.Drawing.Point(0, 0);
            this.pmlMain.Name = "pmlMain";
            this.pmlMain.Size = new System.Drawing.Size(335, 110);
            this.pmlMain.TabIndex = 1;
            // 
            // lblPIN
            // 
            this.lblPIN.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPIN.AutoSize = false;
            this.lblPIN.LabelStyle = LabelStyle.BoldPanel;
            this.lblPIN.Location = new System.Drawing.Point(12, 33);
            this.lblPIN.Name = "lblPIN";
            this.lblPIN.Size = new System.Drawing.Size(311, 43);
            this.lblPIN.StateCommon.ShortText.TextH = PaletteRelativeAlign.Center;
            this.lblPIN.StateCommon.ShortText.TextV = PaletteRelativeAlign.Center;
            this.lblPIN.TabIndex = 3;
            this.lblPIN.Values.Text = "0000";
            // 
            // lblMessage
            // 
            this.lblMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lblMessage.AutoSize = false;
            this.lblMessage.LabelStyle = LabelStyle.TitleControl;
            this.lblMessage.Location = new System.Drawing.Point(12, 6);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(311, 21);
            this.lblMessage.StateCommon.ShortText.TextH = PaletteRelativeAlign.Center;
            this.lblMessage.StateCommon.ShortText.TextV = PaletteRelativeAlign.Near;
            this.lblMessage.TabIndex = 2;
            this.lblMessage.Values.Text = "Please, insert the following PIN on your device:";
            // 
            // cmdOK
            // 
            this.cmdOK.Anchor = System.Windows.Forms.AnchorStyles.Bottom;
            this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.cmdOK.Location = new System.Drawing.Point(123, 82);
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.Size = new System.Drawing.Size(88, 25);
            this.cmdOK.TabIndex = 1;
            this.cmdOK.Values.Text = "OK";
            // 
            // PinMessage
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(335, 110);
            this.ControlBox = false;
            this.Controls.Add(this.pmlMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "PinMessage";
            this.StartPosition = FormStartPosition.CenterScreen;
            ((System.ComponentModel.ISupportInitialize)(this.pmlMain)).EndInit();
            this.pmlMain.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}

/*
 * A modal dialog that collects a user name and a password typed twice. It either adds a new entry
 * or, when given an existing AuthenticationEntry, edits that entry with the name field locked. The
 * caller sets AuthEntries, calls one of the ShowDialog overloads, and reads User and Pass when the
 * result is DialogResult.OK. The OK handler checks the fields and closes with OK only when they
 * pass, while Cancel closes through the button's preset DialogResult.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TelneRel;

namespace UserAuthentication
{
    using ComponentFactory.Krypton.Toolkit;
    using TelneRel.Forms;

    public class frmAddUser : KryptonForm
    {
        /// <summary>
        /// Set by ShowDialog when an entry is passed in. While it is true, the OK handler skips the
        /// duplicate-name check, because the locked name is the entry's own.
        /// </summary>
        private bool editing;
        
        public frmAddUser()
        {
            InitializeComponent();
            editing = false;
        }

        public DialogResult ShowDialog()
        {
            return ShowDialog(null);
        }

        public DialogResult ShowDialog(Form parentForm)
        {
            return ShowDialog(parentForm, null);
        }

        /// <summary>
        /// Centres the dialog on the parent. For example, a parent at X=100 and 600 wide with a
        /// dialog 360 wide gives 100 + 300 - 180 = 220.
        /// </summary>
        public DialogResult ShowDialog(Form parentForm, AuthenticationEntry editEntry)
        {
            if (parentForm != null)
            {
                int locX = parentForm.Location.X + parentForm.Size.Width / 2 - Size.Width / 2;
                int locY = parentForm.Location.Y + parentForm.Size.Height / 2 - Size.Height / 2;
                StartPosition = FormStartPosition.Manual;
                Location = new Point(locX, locY);
            }

            // In edit mode the name cannot be changed, so User returns the existing entry's name.
            if (editEntry != null)
            {
                Text = "Edit User";
                txtName.Text  = editEntry.Username;
                txtName.Enabled = false;
                editing = true;
            } 

            // This calls the base parameterless ShowDialog, because this class's own parameterless
            // overload would lead back here.
            return base.ShowDialog();
        }
        
        public string User { get { return txtName.Text; } }
        public string Pass { get { return txtPass.Text; } }
        /// <summary>
        /// The caller must set this before the user presses OK. If it is null, the OK handler
        /// returns at once and the dialog stays open.
        /// </summary>
        public List<AuthenticationEntry> AuthEntries { get; set; }

        #region Event Handlers

        private void btnOk_Click(object sender, EventArgs e)
        {
            if (AuthEntries == null)
                return;

            if (string.IsNullOrEmpty(txtConfPass.Text) || string.IsNullOrEmpty(txtPass.Text) || string.IsNullOrEmpty(txtName.Text))
            {
                MessageBox.Show("Please fill all fields", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            else
            {
                // string.Compare here is case-sensitive, so "Abc" and "abc" count as a mismatch.
                if (string.Compare(txtPass.Text, txtConfPass.Text) != 0)
                {
                    MessageBox.Show("Password fields do not match", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    if (!editing)
                    {
                        // The match is exact and case-sensitive, so "admin" is rejected when
                        // "admin" exists but accepted when only "Admin" exists.
                        if (AuthEntries.Where(entry => string.Compare(entry.Username, txtName.Text) == 0).Any())
                        {
                            MessageBox.Show("Username " + txtName.Text + " already exists", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return;
                        }
                    }

                    // Setting DialogResult on a modal form ends ShowDialog with OK.
                    DialogResult = System.Windows.Forms.DialogResult.OK;
                    Close();
                }
            }
        }

        #endregion

        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// btnOk has no DialogResult of its own, so only the click handler can close with OK.
        /// btnCancel closes with Cancel without any handler.
        /// </summary>
        private void InitializeComponent()
        {
            kryptonPanel1 = new KryptonPanel();
            btnOk = new KryptonButton();
            btnCancel = new KryptonButton();
            kryptonLabel3 = new KryptonLabel();
            kryptonLabel2 = new KryptonLabel();
            kryptonLabel1 = new KryptonLabel();
            txtConfPass = new KryptonTextBox();
            txtPass = new KryptonTextBox();
            txtName = new KryptonTextBox();
            ((System.ComponentModel.ISupportInitialize)(kryptonPanel1)).BeginInit();
            kryptonPanel1.SuspendLayout();
            SuspendLayout();
            // 
            // kryptonPanel1
            // 
            kryptonPanel1.Controls.Add(btnOk);
            kryptonPanel1.Controls.Add(btnCancel);
            kryptonPanel1.Controls.Add(kryptonLabel3);
            kryptonPanel1.Controls.Add(kryptonLabel2);
            kryptonPanel1.Controls.Add(kryptonLabel1);
            kryptonPanel1.Controls.Add(txtConfPass);
            kryptonPanel1.Controls.Add(txtPass);
            kryptonPanel1.Controls.Add(txtName);
            kryptonPanel1.Dock = DockStyle.Fill;
            kryptonPanel1.Location = new Point(0, 0);
            kryptonPanel1.Name = "kryptonPanel1";
            kryptonPanel1.Size = new Size(352, 137);
            kryptonPanel1.TabIndex = 0;
            // 
            // btnOk
            // 
            btnOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnOk.Location = new Point(153, 100);
            btnOk.Name = "btnOk";
            btnOk.Size = new Size(90, 25);
            btnOk.TabIndex = 3;
            btnOk.Values.Text = "OK";
            btnOk.Click += new EventHandler(this.btnOk_Click);
            // 
            // btnCancel
            // 
            btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            btnCancel.DialogResult = DialogResult.Cancel;
            btnCancel.Location = new Point(249, 100);
            btnCancel.Name = "btnCancel";
            btnCancel.Size = new Size(90, 25);
            btnCancel.TabIndex = 4;
            btnCancel.Values.Text = "Cancel";
            // 
            // kryptonLabel3
            // 
            kryptonLabel3.LabelStyle = LabelStyle.BoldPanel;
            kryptonLabel3.Location = new Point(5, 64);
            kryptonLabel3.Name = "kryptonLabel3";
            kryptonLabel3.Size = new Size(109, 20);
            kryptonLabel3.TabIndex = 1;
            kryptonLabel3.Values.Text = "Confirm Password";
            // 
            // kryptonLabel2
            // 
            kryptonLabel2.LabelStyle = LabelStyle.BoldPanel;
            kryptonLabel2.Location = new Point(5, 35);
            kryptonLabel2.Name = "kryptonLabel2";
            kryptonLabel2.Size = new Size(62, 20);
            kryptonLabel2.TabIndex = 1;
            kryptonLabel2.Values.Text = "Password";
            // 
            // kryptonLabel1
            // 
            kryptonLabel1.LabelStyle = LabelStyle.BoldPanel;
            kryptonLabel1.Location = new Point(5, 6);
            kryptonLabel1.Name = "kryptonLabel1";
            kryptonLabel1.Size = new Size(43, 20);
            kryptonLabel1.TabIndex = 1;
            kryptonLabel1.Values.Text = "Name";
            // 
            // txtConfPass
            // 
            txtConfPass.Location = new Point(116, 61);
            txtConfPass.Name = "txtConfPass";
            txtConfPass.PasswordChar = '●';
            txtConfPass.Size = new Size(223, 23);
            txtConfPass.TabIndex = 2;
            txtConfPass.UseSystemPasswordChar = true;
            // 
            // txtPass
            // 
            txtPass.Location = new Point(116, 32);
            txtPass.Name = "txtPass";
            txtPass.PasswordChar = '●';
            txtPass.Size = new Size(223, 23);
            txtPass.TabIndex = 1;
            txtPass.UseSystemPasswordChar = true;
            // 
            // txtName
            // 
            txtName.Location = new Point(116, 3);
            txtName.Name = "txtName";
            txtName.Size = new Size(223, 23);
            txtName.TabIndex = 0;
            // 
            // frmAddUser
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(352, 137);
            Controls.Add(kryptonPanel1);
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "frmAddUser";
            ShowIcon = false;
            ShowInTaskbar = false;
            Text = "Add User";
            ((System.ComponentModel.ISupportInitialize)(kryptonPanel1)).EndInit();
            kryptonPanel1.ResumeLayout(false);
            kryptonPanel1.PerformLayout();
            ResumeLayout(false);
        }

        private KryptonPanel kryptonPanel1;
        private KryptonLabel kryptonLabel3;
        private KryptonLabel kryptonLabel2;
        private KryptonLabel kryptonLabel1;
        private KryptonTextBox txtConfPass;
        private KryptonTextBox txtPass;
        private KryptonTextBox txtName;
        private KryptonButton btnOk;
        private KryptonButton btnCancel;

        #endregion
    }
}

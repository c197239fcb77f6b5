using System.ComponentModel;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;
using System.Windows.Forms;

namespace UserAuthentication
{
public partial class frmLogin : KryptonForm
{
    private KryptonPanel kryptonPanel1;
    private KryptonLabel lblPass;
    private KryptonTextBox txtPass;
    private KryptonLabel lblUser;
    private KryptonTextBox txtUser;
    private KryptonButton btnLogin;

    private System.Windows.Forms.PictureBox pctLogo;

    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;

    /// <summary>
    /// Clean up any resources being used.
    /// </summary>
    /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    protected override void Dispose(bool disposing)
    {
        if (disposing && (components != null))
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        kryptonPanel1 = new ComponentFactory.Krypton.Toolkit.KryptonPanel();
        this.pctLogo = new System.Windows.Forms.PictureBox();
        lblPass = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
        txtPass = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
        lblUser = new ComponentFactory.Krypton.Toolkit.KryptonLabel();
        txtUser = new ComponentFactory.Krypton.Toolkit.KryptonTextBox();
        btnLogin = new ComponentFactory.Krypton.Toolkit.KryptonButton();
        ((System.ComponentModel.ISupportInitialize)(this.kryptonPanel1)).BeginInit();
        this.kryptonPanel1.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
        this.SuspendLayout();
        // 
        // kryptonPanel1
        // 
        this.kryptonPanel1.Controls.Add(this.pctLogo);
        this.kryptonPanel1.Controls.Add(lblPass);
        this.kryptonPanel1.Controls.Add(txtPass);
        this.kryptonPanel1.Controls.Add(lblUser);
        this.kryptonPanel1.Controls.Add(txtUser);
        this.kryptonPanel1.Controls.Add(btnLogin);
        this.kryptonPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
        this.kryptonPanel1.Location = new System.Drawing.Point(0, 0);
        this.kryptonPanel1.Name = "kryptonPanel1";
        this.kryptonPanel1.Size = new System.Drawing.Size(381, 315);
        this.kryptonPanel1.TabIndex = 0;
        // 
        // pctLogo
        // 
        this.pctLogo.BackColor = System.Drawing.Color.Transparent;
        this.pctLogo.Image = global::TelneRel.Properties.Resources.taltavio_logo;
        this.pctLogo.Location = new System.Drawing.Point(36, 3);
        this.pctLogo.Name = "pctLogo";
        this.pctLogo.Size = new System.Drawing.Size(308, 175);
        this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
        this.pctLogo.TabIndex = 3;
        this.pctLogo.TabStop = false;
        // 
        // lblPass
        // 
        lblPass.LabelStyle = LabelStyle.NormalPanel;
        lblPass.Location = new System.Drawing.Point(36, 232);
        lblPass.Name = "lblPass";
        lblPass.Size = new System.Drawing.Size(62, 20);
        lblPass.TabIndex = 2;
        lblPass.Values.Text = "Password";
        // 
        // txtPass
        // 
        txtPass.Location = new System.Drawing.Point(106, 229);
        txtPass.Name = "txtPass";
        txtPass.PasswordChar = '●';
        txtPass.Size = new System.Drawing.Size(175, 23);
        txtPass.TabIndex = 1;
        txtPass.UseSystemPasswordChar = true;
        // 
        // lblUser
        // 
        lblUser.LabelStyle = LabelStyle.NormalPanel;
        lblUser.Location = new System.Drawing.Point(36, 206);
        lblUser.Name = "lblUser";
        lblUser.Size = new System.Drawing.Size(65, 20);
        lblUser.TabIndex = 2;
        lblUser.Values.Text = "Username";
        // 
        // txtUser
        // 
        txtUser.Location = new System.Drawing.Point(106, 203);
        txtUser.Name = "txtUser";
        txtUser.Size = new System.Drawing.Size(175, 23);
        txtUser.TabIndex = 0;
        // 
        // btnLogin
        // 
        btnLogin.Location = new System.Drawing.Point(106, 267);
        btnLogin.Name = "btnLogin";
        btnLogin.Size = new System.Drawing.Size(175, 25);
        btnLogin.TabIndex = 2;
        btnLogin.Values.Text = "Login";
        btnLogin.Click += new System.EventHandler(this.btnLogin_Click);
        // 
        // frmLogin
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.ClientSize = new System.Drawing.Size(381, 315);
        this.Controls.Add(this.kryptonPanel1);
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "frmLogin";
        this.ShowIcon = false;
        this.ShowInTaskbar = false;
        this.Text = "Login";
        ((System.ComponentModel.ISupportInitialize)(this.kryptonPanel1)).EndInit();
        this.kryptonPanel1.ResumeLayout(false);
        this.kryptonPanel1.PerformLayout();
        ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
        this.ResumeLayout(false);

    }
}
}

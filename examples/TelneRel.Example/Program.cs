using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel.Logger;
using UserAuthentication;

[assembly: TelneRel.AssemblyFirstReleaseDate("2024")]

namespace TelneRel.Example
{
    /// <summary>
    /// A program using TelneRel: it logs into a Logs folder beside itself, shows its log, adds
    /// and signs in the users of its local user store, and imports the members of directory groups.
    /// </summary>
    internal static class Program
    {
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            AbstractLogger logger = LoggerFactory.Instance;
            logger.RootFolder = Path.Combine(Application.StartupPath, "Logs");
            logger.FileRootName = "Example";
            logger.Application = "Example";
            logger.EnumToLog = 0x1FF - AbstractLogger.DefaultEnumType;
            Directory.CreateDirectory(logger.RootFolder);

            KryptonForm form = new KryptonForm { Text = "TelneRel example", ClientSize = new Size(240, 10) };
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown };
            form.Controls.Add(buttons);
            Action<string, Action> add = (text, click) =>
            {
                KryptonButton button = new KryptonButton { Text = text, Width = 220 };
                button.Click += (s, e) => click();
                buttons.Controls.Add(button);
                form.ClientSize = new Size(240, buttons.Controls.Count * 31 + 8);
            };

            add("Log some lines", () =>
            {
                logger.AddLog(ENUM_LogType.INFO, "Program started");
                logger.AddLog(ENUM_LogType.WARNING, "Disk almost full");
                logger.AddLog(ENUM_LogType.ERROR, "Device not found");
                logger.AddLog(ENUM_LogType.DEBUG, "Tick", "Scheduler");
            });
            add("Log viewer", () => logger.ShowInfoForm("Example log", false));
            add("Add user", () =>
            {
                using (frmAddUser dlg = new frmAddUser { AuthEntries = AuthenticationManager.Instance.Configuration.AuthEntries })
                    if (dlg.ShowDialog(form) == DialogResult.OK) AuthenticationManager.Instance.AddLocalUser(dlg.User, dlg.Pass);
            });
            add("Login", () =>
            {
                using (frmLogin dlg = new frmLogin())
                    if (dlg.ShowDialog(form) == DialogResult.OK)
                        logger.AddLog(ENUM_LogType.INFO, "Signed in: " + AuthenticationManager.Instance.LoggedUser.Username);
            });
            add("Directory groups", () =>
            {
                using (frmLDAPGroups dlg = new frmLDAPGroups())
                {
                    // Centred on the screen: the dialog is wider than this form.
                    Rectangle screen = Screen.PrimaryScreen.WorkingArea;
                    List<string> users = dlg.ShowDialog(screen.Location, screen.Size, AuthenticationManager.Instance.Configuration);
                    if (users != null) logger.AddLog(ENUM_LogType.INFO, "Directory users ticked: " + string.Join(", ", users));
                }
            });
            add("Import directory group", () =>
            {
                TelneRel.Forms.InputBoxResult group = TelneRel.Forms.InputBox.Show("The directory group whose members become users", "Import directory group", "");
                if (group.ReturnCode != DialogResult.OK) return;
                AuthenticationManager.Instance.ImportUserGroups(new List<string> { group.Text });
                AuthenticationManager.Instance.SaveSettings();
                logger.AddLog(ENUM_LogType.INFO, "Users: " + string.Join(", ", AuthenticationManager.Instance.Configuration.AuthEntries.Select(a => a.Username + (a.LDAP ? " (directory)" : ""))));
            });
            add("About box", () => TelneRel.Forms.About.Show("About", "TelneRel example", "2024", "1.0", "\nExample notes.", null));
            add("Splash", () =>
            {
                TelneRel.Forms.SplashForm splash = new TelneRel.Forms.SplashForm { Caption = "TelneRel example" };
                splash.AsyncShow();
                for (int i = 0; i <= 100; i += 25)
                {
                    splash.AsyncShowProgress("Loading " + i + "%", i);
                    TelneRel.Functions.SystemInfo.LibSystem.ShortWaitMsec(400);
                }
                splash.AsyncClose();
            });
            add("Font dialog", () =>
            {
                using (TelneRel.Forms.FontDialog dlg = new TelneRel.Forms.FontDialog())
                    if (dlg.ShowDialog(form) == DialogResult.OK) logger.AddLog(ENUM_LogType.INFO, "Font: " + dlg.Font);
            });
            add("Toolbox controls", () => new ControlsForm().Show(form));
            foreach (Control combo in new Control[] { new TelneRel.Controls.ComboAngle(), new TelneRel.Controls.ComboShadow(),
                new TelneRel.Controls.ComboNumericSlider(), new TelneRel.Controls.ComboContentAlignments() })
            {
                combo.Width = 220;
                buttons.Controls.Add(combo);
                form.ClientSize = new Size(240, form.ClientSize.Height + 28);
            }
            Application.Run(form);
        }
    }
}

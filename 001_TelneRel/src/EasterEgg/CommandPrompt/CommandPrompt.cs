/*
 * Turns a single-control form into a shell session. It hides the control's children, lays a
 * ConsolePixtureBox over them and starts cmd on Windows NT or sh elsewhere inside it. A timer
 * polls the process every 101 ms and, once it has exited, closes the form with DialogResult.OK.
 * Double-clicking the form clears the shown output, and Dispose frees the picture box and stops
 * and frees the timer.
 */
namespace TelneRel.EasterEgg.CommandPrompt
{
    #region using directives

    using System;
    using System.Windows.Forms;

    #endregion using directives

    #region CommandPromt

    class CommandPrompt : IEasterEgg
    {
        #region Public Events

        public event RefreshRequest OnRefreshRequest;

        #endregion Public Events

        #region Properties

        public String Key
        {
            get
            {
                return key;
            }
        }

        #endregion Properties

        #region Variables

        ConsolePixtureBox picEasterEgg;
        Timer tmr = null;
        String key = "999";

        #endregion Variables

        #region Constructors

        public CommandPrompt() { }

        #endregion Constructors

        #region Functions

        public bool Initialize(Form form)
        {
            bool result = false;

            if (form == null) return result;
            if (form.Controls == null) return result;
            // Only a form with exactly one top-level control is accepted; otherwise false is
            // returned before anything changes.
            if (form.Controls.Count != 1) return result;

            Control ctrl = form.Controls[0];

            if (ctrl == null) return result;
            if (ctrl.Controls == null) return result;

            foreach (Control c in ctrl.Controls)
                c.Visible = false;

            picEasterEgg = new ConsolePixtureBox();
            picEasterEgg.BackColor = System.Drawing.Color.Transparent;
            picEasterEgg.Location = new System.Drawing.Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new System.Drawing.Size(ctrl.Width, ctrl.Height);
            picEasterEgg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Image = null;
            picEasterEgg.Visible = true;
            ctrl.Controls.Add(picEasterEgg);
            form.KeyPreview = true;
            form.DoubleClick += new EventHandler((s, e) =>
            {
                picEasterEgg.ClearOutput();
            });
            // Off Windows there is no cmd: the system shell runs instead.
            picEasterEgg.StartProcess(Environment.OSVersion.Platform == PlatformID.Win32NT ? "cmd" : "sh", null);

            tmr = new Timer();
            tmr.Interval = 101;
            tmr.Tick += new EventHandler((sender, e) =>
            {
                // Each tick returns at once while the process is still running.
                if (picEasterEgg.IsProcessRunning)
                    return;

                if (form != null)
                {
                    try
                    {
                        form.DialogResult = DialogResult.OK;
                        form.Close();
                        form.Dispose();
                        // Nulling the captured form makes any later tick skip the close, and
                        // errors while closing are swallowed so the timer still gets disabled.
                        form = null;
                    }
                    catch
                    {
                    }
                }

                tmr.Enabled = false;
            });
            tmr.Enabled = true;

            // Success is reported once the process start has been requested.
            result = true;
            return result;
        }

        public void Dispose()
        {
            if (picEasterEgg != null)
                picEasterEgg.Dispose();

            picEasterEgg = null;

            if (tmr != null)
            {
                // The timer is disabled before disposal so no further tick runs against the nulled
                // picture box.
                tmr.Enabled = false;
                tmr.Dispose();
                tmr = null;
            }
        }

        #endregion Functions
    }

    #endregion CommandPromt
}

/*
 * Replaces the contents of a single-control form with a snapshot of that control, drawn as text in
 * an embedded console window. Initialize captures the control, hides its children, docks a
 * CmdPanel holding the capture over it and lets the panel open and draw the console. Closing the
 * form runs Dispose, which releases the console and then frees the panel and the snapshot.
 */
namespace TelneRel.EasterEgg.CmdArt
{
    #region using directives

    using System;
    using System.Drawing;
    using System.Windows.Forms;


    #endregion using directives

    #region CmdArt

    class CmdArt : IEasterEgg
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

        CmdPanel pnlEasterEgg;
        Bitmap originalBitmap = null;
        String key = "002";

        #endregion Variables

        #region Constructors

        public CmdArt() { }

        #endregion Constructors

        #region Functions

        public bool Initialize(Form form)
        {
            bool result = false;

            if (form == null) return result;
            if (form.Controls == null) return result;
            // Only a form with exactly one top-level control is handled; anything else returns
            // false with nothing changed.
            if (form.Controls.Count != 1) return result;

            Control ctrl = form.Controls[0];

            if (ctrl == null) return result;
            if (ctrl.Controls == null) return result;

            // The capture is taken before the children are hidden, so the snapshot shows the
            // control as it looked on screen.
            originalBitmap = ScreenCapture.ScreenCapture.CaptureWindow(ctrl.Handle) as Bitmap;
            if (originalBitmap == null) return result;

            foreach (Control c in ctrl.Controls)
                c.Visible = false;

            pnlEasterEgg = new CmdPanel();
            form.FormClosed += new FormClosedEventHandler((sender, e) =>
            {
                Dispose();
            });
            pnlEasterEgg.Image = originalBitmap;
            pnlEasterEgg.Location = new System.Drawing.Point(0, 0);
            pnlEasterEgg.Name = "pnlEasterEgg";
            pnlEasterEgg.TabIndex = 0;
            pnlEasterEgg.TabStop = false;
            pnlEasterEgg.Visible = true;
            ctrl.Controls.Add(pnlEasterEgg);
            pnlEasterEgg.Dock = DockStyle.Fill;

            result = pnlEasterEgg.Initialize();

            return result;
        }

        public void Dispose()
        {
            try
            {
                if (pnlEasterEgg != null)
                {
                    pnlEasterEgg.Release();
                    pnlEasterEgg.Dispose();
                }
                pnlEasterEgg = null;
            }
            catch
            {
            }

            // Each release step has its own try block, so a failure while freeing the panel still
            // lets the bitmap be disposed.
            try
            {
                if (originalBitmap != null)
                    originalBitmap.Dispose();
                originalBitmap = null;
            }
            catch
            {
            }
        }

        #endregion Functions
    }

    #endregion CmdArt
}

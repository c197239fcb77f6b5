/*
 * Takes over a form holding exactly one control, hides that control's children and covers the
 * control's whole area with a ChessPictureBox. Key releases on the form are forwarded to the box,
 * and the box is disposed when the form closes or when Dispose runs.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace TelneRel.EasterEgg.Chess
{
    class Chess : IEasterEgg, IDisposable
    {
        public event RefreshRequest OnRefreshRequest;

        public string Key
        {
            get { return key; }
        }
        string key = "600";

        ChessPictureBox picEasterEgg;

        public Chess()
        {
        }

        /// <summary>
        /// Returns false with nothing changed unless the form has exactly one control and that
        /// control's child collection exists. Children are hidden and the box is added only after
        /// every check passes.
        /// </summary>
        public bool Initialize(Form form)
        {
            bool success = false;

            if (form == null) return success;
            if (form.Controls == null) return success;
            if (form.Controls.Count != 1) return success;

            Control cntrl = form.Controls[0];
            if (cntrl == null) return success;
            if (cntrl.Controls == null) return success;

            foreach (Control c in cntrl.Controls) c.Visible = false;

            picEasterEgg = new ChessPictureBox();
            picEasterEgg.BackColor = Color.Transparent;
            picEasterEgg.Font = new Font(FontFamily.GenericMonospace, 11F, FontStyle.Regular);
            picEasterEgg.Location = new System.Drawing.Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new System.Drawing.Size(cntrl.Width, cntrl.Height);
            picEasterEgg.SizeMode = PictureBoxSizeMode.StretchImage;
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;
            cntrl.Controls.Add(picEasterEgg);

            // KeyPreview lets the form see key releases even while a child control has focus, so
            // the menu digits reach the box.
            form.KeyPreview = true;

            form.KeyUp += (object s, KeyEventArgs e) => { if (picEasterEgg != null) picEasterEgg.KeyPressedUp(e); };
            form.FormClosing += (object s, FormClosingEventArgs e) =>
            {
                if (picEasterEgg != null) picEasterEgg.Dispose();
            };

            success = true;
            return success;
        }

        public void Dispose()
        {
            if (picEasterEgg == null) return;

            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
    }
}

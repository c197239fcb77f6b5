/*
 * A form that stacks a given set of controls down a scrolling panel, beside a preview picture box,
 * and then resizes itself to fit them. SetItems replaces the panel contents and passes the summed
 * item height to AutosizeForm. GetButtonByName and GetFrmMorePreview give callers access to the
 * placed buttons and the preview box. The preview's Paint handler draws its Text in light gray.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls.PolyWidget
{
    public partial class FrmMore : Form
    {
        public FrmMore()
        {
            InitializeComponent();
        }

        /// <summary>
        /// corect the autoscroll bug when autoscroll is changed to false
        /// </summary>
        private void FrmMore_Load(object sender, EventArgs e)
        {
            // Turning AutoScroll off, disabling and zeroing the horizontal bar, and then turning
            // AutoScroll back on keeps the panel from showing a horizontal scrollbar.
            pnlItems.AutoScroll = false;
            pnlItems.HorizontalScroll.Enabled = false;
            pnlItems.HorizontalScroll.Visible = false;
            pnlItems.HorizontalScroll.Maximum = 0;
            pnlItems.AutoScroll = true;
        }
        internal void SetItems(List<Control> list)
        {
            picPreview.BackColor = Color.FromArgb(64, 64, 64);
            // A is the running top offset, so each control starts where the one before it ends;
            // heights 30 and 40 give tops 0 and 30, and A ends at 70.
            int A = 0;
            pnlItems.Controls.Clear();
            for (int i = 0; i < list.Count; i++)
            {
                pnlItems.Controls.Add(list[i]);
                // The control is read back by index, which matches the loop counter because the
                // panel was cleared and Add appends in order.
                Control C = pnlItems.Controls[i];
                C.Left = 0;
                C.Top = A;
                // The width leaves room for a vertical scrollbar so that the bar does not cover
                // the items.
                C.Width = pnlItems.Width - SystemInformation.VerticalScrollBarWidth;
                A += C.Height;
            }
            AutosizeForm(A);
            
        }
        internal KryptonButton GetButtonByName(string name)
        {
            // The lookup is by control Name. If no control has that name, the result is null; the
            // cast throws if the control found is not a KryptonButton.
            KryptonButton button = (KryptonButton)pnlItems.Controls[name];
            return button;
        }
        internal PictureBox GetFrmMorePreview()
        {
            return picPreview;
        }
        private void picPreview_Paint(object sender, PaintEventArgs e)
        {
            using (Font font = new Font("Arial", 10f))
            {
                
                e.Graphics.DrawString(picPreview.Text, font, Brushes.LightGray, new Point(2, 2));
            }
        }
        void AutosizeForm(int y)
        {
            // windowB is the non-client height, meaning the title bar and borders, taken as outer
            // height minus client height.
            int windowB = Height - ClientSize.Height;
            // The panel's top margin is repeated below the items; with top 12, items 400 and
            // borders 39, the height is 24 + 400 + 39 = 463.
            Height = (pnlItems.Top * 2) + y + windowB;

            //correcting the position when autosized if out of screen
            int screenH = Screen.PrimaryScreen.Bounds.Height;
            // When the bottom edge falls below the primary screen, the form's height is capped if
            // it is taller than the screen, and the form moves up so that its bottom meets the
            // screen edge.
            if (Top + Height > screenH)
            {
                if (Height > screenH) Height = screenH - windowB;
                Top = screenH - Height;
            }  
        }
    }
}

/*
 * Drives the floating StarTrekForms with a WinForms timer. BeamMeUp takes the list, shows each
 * form and enables the 150 ms timer. Every tick calls Timer on each form with one shared Random.
 * Keys forwarded from the host form either stop and hide everything (Escape) or reset each form.
 * Dispose stops the timer and closes and disposes the forms.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.StarTrek
{
    class StarTrekPictureBox : PictureBox
    {
        private Timer timer;
        private delegate void OnTickCallback(Object sender, EventArgs e);
        private List<StarTrekForm> objects = null;
        private Random rnd = null;

        public StarTrekPictureBox()
        {
            DoubleBuffered = true;
            // Seeded with the current millisecond, a value from 0 to 999, so runs usually differ
            // in where the forms jump.
            rnd = new Random(DateTime.UtcNow.Millisecond);
            SetTimer();
        }

        public Boolean BeamMeUp(List<StarTrekForm> transports)
        {
            if (transports == null) return false;
            objects = transports;
            foreach (StarTrekForm f in objects)
                f.Show();
            // SetTimer creates the timer disabled, so nothing animates until this point.
            if (timer != null) timer.Enabled = true;
            return true;
        }


        private void SetTimer()
        {
            timer = new Timer();
            
            timer.Tick += new EventHandler(OnTick);
            timer.Interval = 150;
            timer.Enabled = false;
        }


        private void OnTick(Object sender, EventArgs e)
        {
            try
            {
                // Marshals to the control's thread when needed. Exceptions from the forms are
                // swallowed so they do not escape the timer event.
                if (this.InvokeRequired)
                {
                    this.Invoke(new OnTickCallback(OnTick), sender, e);
                }
                else
                {
                    foreach (StarTrekForm f in objects)
                        f.Timer(rnd);
                }

            }
            catch { }
        }

        internal void KeyPressedDown(Keys keyData)
        {
            // Escape stops the timer and hides the forms. Any other key resets every form to its
            // start position at full opacity while the timer keeps its state.
            if (keyData == Keys.Escape)
            {
                timer.Enabled = false;
                if (objects != null)
                {
                    foreach (StarTrekForm f in objects)
                        f.Hide();
                }
            }
            else
            {
                if (objects != null)
                {
                    foreach (StarTrekForm f in objects)
                        f.Reset();
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (timer != null)
            {
                timer.Tick -= new EventHandler(OnTick);
                timer.Enabled = false;
                timer.Dispose();
                timer = null;
            }

            if (objects != null)
            {
                // Forms are taken from the front and removed before being closed and disposed. A
                // null entry ends the loop, and the Clear below drops whatever remains.
                while (objects.Count > 0)
                {
                    StarTrekForm f = objects[0];
                    if (f == null) 
                    {
                        break;
                    }
                    objects.RemoveAt(0);

                    f.Close();
                    f.Dispose();
                    f = null;
                }
                objects.Clear();
                objects = null;
            }

            base.Dispose(disposing);
        }
    }
}

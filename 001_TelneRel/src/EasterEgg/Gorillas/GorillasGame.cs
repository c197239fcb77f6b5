/*
 * Hosts the board as a WinForms ApplicationContext. The constructor loads the sprites, hooks the
 * form's key and paint events, creates a buffered surface over the picture box and builds the
 * board; Start then runs the board's games on a worker thread. Form events only set board
 * properties, which the worker polls. Dispose signals ExitApp, stops the thread, then releases the
 * images, handlers and graphics.
 */
using TelneRel.Functions;
using TelneRel.Functions.SystemInfo;
using System.Collections.Generic;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Gorillas
{
    class GorillasGame : ApplicationContext
    {
        private Thread cThread;
        private Form f = null;
        private Graphics g = null;
        private BufferedGraphics buffGraphics = null;
        private GorillasBoard board = null;

        /// <summary>
        /// Keys are the ones GorillasBoard looks up; the board shares this dictionary, and Dispose
        /// disposes its images.
        /// </summary>
        private Dictionary<string, Image> panelViews = new Dictionary<string, Image>();

        public GorillasGame(Form form, GorillasPictureBox box)
        {
            // With a null argument nothing is set up and cThread stays null, so Start returns
            // false.
            if (form == null) return;
            if (box == null) return;
          

            panelViews.Add("B0", Helpers.StringToImage(Helpers.Banana0));
            panelViews.Add("B1", Helpers.StringToImage(Helpers.Banana1));
            panelViews.Add("B2", Helpers.StringToImage(Helpers.Banana2));
            panelViews.Add("B3", Helpers.StringToImage(Helpers.Banana3));
            panelViews.Add("GL", Helpers.StringToImage(Helpers.GorillaLeft));
            panelViews.Add("GR", Helpers.StringToImage(Helpers.GorillaRight));
            panelViews.Add("GS", Helpers.StringToImage(Helpers.GorillaStop));
            panelViews.Add("SH", Helpers.StringToImage(Helpers.SunH));
            panelViews.Add("SO", Helpers.StringToImage(Helpers.SunO));

            f = form;

            f.KeyPress += Form_KeyPress;
            f.KeyUp += Form_KeyUp;
            f.Paint += Form_Paint;
            // Lets the form see key presses even when a child control has focus.
            f.KeyPreview = true;
            
            MainForm = f;
            g = box.CreateGraphics();

            // The back buffer is sized to the form, the board to the picture box.
            buffGraphics = BufferedGraphicsManager.Current.Allocate(g, new Rectangle(0, 0, f.Size.Width, f.Size.Height ));
            board = new GorillasBoard(box.Size, panelViews);
            // The thread exists only if Initialize accepted all three surfaces.
            if (board.Initialize(box, g, buffGraphics))
                cThread = new Thread(new ThreadStart(MainThread));
        }

        protected override void Dispose(bool disposing)
        {
            // The stop flag and short wait come first so the worker's polling loops can leave
            // before the thread is ended and the graphics it draws on are disposed.
            if (board != null) board.ExitApp = true;
            LibSystem.ShortWaitMsec(33);
            DisposeThread();
            board = null;
            if (panelViews != null)
            {
                foreach (Image im in panelViews.Values)
                    if (im != null)
                        im.Dispose();
            }
            panelViews = null;
            if (f != null)
            {
                f.KeyPress -= Form_KeyPress;
                f.KeyUp -= Form_KeyUp;
                f.Paint -= Form_Paint;
                f = null;
            }
            if (buffGraphics != null) buffGraphics.Dispose();
            buffGraphics = null;
            if (g != null) g.Dispose();
            g = null;

            base.Dispose(disposing);
        }

        /// <summary>
        /// Starts the game. Returns true the first time the Game is started. Returns false if any issue occurs.
        /// </summary>
        /// <returns></returns>
        public bool Start()
        {
            if (cThread == null) return false;

            cThread.Start();
            return true;
        }

        private void MainThread()
        {
            if (board == null) return;
            // Plays sets of rounds back to back until ExitApp; the second null check covers
            // Dispose clearing board meanwhile.
            do
            {
                board.PlayGame();
                if (board == null) return;
            } while (!board.ExitApp);

        }
        

        private void DisposeThread()
        {
            if (cThread == null) return;

            try
            {
                // Any exception from aborting or joining is ignored; the field is cleared either
                // way.
                cThread.Abort();
                cThread.Join();
            } catch { }
            finally {
                cThread = null;
            }
        }

        private void Form_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (board == null) return;
            // Any key press ends the board's final-score wait.
            board.KeyChar = e.KeyChar;
        }

        private void Form_KeyUp(object sender, KeyEventArgs e)
        {
              if (board == null) return;

            if (e.KeyCode == Keys.Return)
                board.KeyChar = '\r';
        }

        private void Form_Paint(object sender, PaintEventArgs e)
        {
            if (board == null) return;
            // Painting happens on the worker; the flag asks its waiting loops to re-render.
            board.PaintRequest = true;
        }

    }
}

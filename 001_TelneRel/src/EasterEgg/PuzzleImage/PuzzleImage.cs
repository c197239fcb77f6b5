using System;
using System.Windows.Forms;
using System.Drawing;
using TelneRel.ScreenCapture;

namespace TelneRel.EasterEgg.PuzzleImage
{
    /// <summary>
    /// Handles the PuzzleImagePictureBox class
    /// using the IEasterEgg interface.
    /// </summary>
    class PuzzleImage : IEasterEgg, IDisposable
    {
        /// <summary>
        /// Instanciate the class.
        /// </summary>
        public PuzzleImage() { }
        /// <summary>
        /// Raised when a refresh is requested.
        /// </summary>
        public event RefreshRequest OnRefreshRequest;
        /// <summary>
        /// Unique identifier for the child EasterEgg
        /// </summary>
        public string Key
        {
            get { return key; }
        }
        /// <summary>
        /// Unique identifier for the child EasterEgg.
        /// </summary>
        private const string key = "014";
        /// <summary>
        /// Handles the PuzzleImagePictureBox class
        /// </summary>
        private PuzzleImagePictureBox picEasterEgg;
        /// <summary>
        /// Responsible for handling the initialization and determination
        /// of all the main elements of the form in order for the 
        /// game to work.
        /// </summary>
        public bool Initialize(Form form)
        {
            bool outPut = false;
            if (form == null) return outPut;
            else if (form.Controls == null) return outPut;
            else if (form.Controls.Count != 1) return outPut;
            else
            {
                Control control = form.Controls[0];
                if (control == null) return outPut;
                else if (control.Controls == null) return outPut;
                else
                {
                    // The form's own controls are hidden, not removed, so the picture box shows
                    // over the area they had.
                    foreach (Control ct in control.Controls)
                        ct.Visible = false;
                    picEasterEgg = new PuzzleImagePictureBox();
                    picEasterEgg.BackColor = System.Drawing.Color.Transparent;
                    picEasterEgg.Location = new System.Drawing.Point(0, 0);
                    picEasterEgg.Name = "picEasterEgg";
                    picEasterEgg.Size = new Size(control.Width, control.Height);
                    picEasterEgg.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
                    picEasterEgg.TabIndex = 19;
                    picEasterEgg.TabStop = false;
                    // Two captures are made: one at 0f kept as ClassicImage, and one at 0.3f used
                    // as the shown image.
                    picEasterEgg.ClassicImage = (Bitmap)ScreenCapture.ScreenCapture.CaptureWindow(control.Handle, 0f);
                    picEasterEgg.Image = ScreenCapture.ScreenCapture.CaptureWindow(control.Handle, 0.3f);
                    picEasterEgg.Visible = true;
                    control.Controls.Add(picEasterEgg);
                    // KeyPreview lets the form see arrow keys before a focused child control takes
                    // them.
                    form.KeyPreview = true;
                    // The handler is never removed, so key presses go to the picture box for as
                    // long as the form lives and the picture box has not been disposed.
                    form.KeyUp += new KeyEventHandler((object s, KeyEventArgs e) =>
                    {
                        if (picEasterEgg != null) picEasterEgg.KeyPressedUp(e);
                    });
                    outPut = true;
                    return outPut;
                }
            }
        }
        /// <summary>
        /// Handles the destruction of this class and its subsequent objects.
        /// </summary>
        public void Dispose()
        {
            if (picEasterEgg == null) return;
            picEasterEgg.Dispose();
            picEasterEgg = null;
        }
    }
}

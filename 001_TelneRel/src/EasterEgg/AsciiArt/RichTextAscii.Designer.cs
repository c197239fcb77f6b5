using System.Windows.Forms;

namespace TelneRel.EasterEgg.AsciiArt
{
    internal class RichTextAscii : RichTextBox
    {
        public System.Drawing.Bitmap Image { get; set; }
        private int pixelsToChar = 1;
        private int charsNumber = 16;
        private float zoom = 16.5f;

        public RichTextAscii()
            : base()
        {
            this.Init();
        }

        public bool Initialize()
        {
            this.Init();

            return this.Ascii();
        }

        protected override void OnMouseClick(System.Windows.Forms.MouseEventArgs e)
        {
            base.OnMouseClick(e);
            if (e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                this.charsNumber++;
                if (charsNumber > 64)
                    charsNumber = 8;
                this.Ascii();
            }
        }

        protected override void OnMouseWheel(System.Windows.Forms.MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            int mod = 1;
            if (e.Delta < 0) mod = -1;
            this.pixelsToChar += mod;
            if (pixelsToChar < 1)
                pixelsToChar = 20;
            if (pixelsToChar > 20)
                pixelsToChar = 1;
            this.zoom = 16.5f * pixelsToChar;
            this.Ascii();
        }

        private void Init()
        {
            this.WordWrap = false;
            ScrollBars = RichTextBoxScrollBars.None;
            Text = string.Empty;
        }

        private bool Ascii()
        {
            if (this.Image == null) return false;
            this.Text = AsciiBitmap.ASCIIFilter(
                AsciiBitmap.ScaleBitmap(this.Image, zoom / 100.0f),
                this.pixelsToChar,
                this.charsNumber);
            this.Focus();
            return true;
        }
    }
}

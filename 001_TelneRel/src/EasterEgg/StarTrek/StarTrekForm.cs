/*
 * Shows one captured image as a borderless, topmost, click-through layered window that fades in
 * and out and jumps to random screen spots. The constructor builds nine versions of the image,
 * from coarse blocks up to the original. Each Timer call steps an opacity value and picks the
 * matching image from it. Draw then pushes that image through UpdateLayeredWindow, on the UI
 * thread. Reset returns the form to its capture position at full opacity.
 */
using System;
using System.Drawing;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using System.Threading;
using TelneRel.API.Windows;
using TelneRel.API.Structures;

namespace TelneRel.EasterEgg.StarTrek
{
    class StarTrekForm : Form
    {
        #region Public properties
        /// <summary>
        /// Index 8 holds the original image and index 0 the coarsest (8-pixel blocks). The index
        /// chosen in Timer rises with opacity, so the image sharpens as the form fades in.
        /// </summary>
        private Bitmap[] _images = new Bitmap[9];
        private Int32 imgIndex = 0;
        private Point _startPoint = Point.Empty;
        private Point _originalPoint = Point.Empty;
        public bool IsLayered { get; set; }
        public bool IsTransparent { get; set; }
        public bool IsClosable { get; set; }
        #endregion Public properties

        #region Private methods
        /// <summary>
        /// Opacity step per Timer call. Its sign flips at -0.5 and 1.5, so the value runs past both
        /// 0 and 1 before turning back.
        /// </summary>
        private double Factor = 0.05;
        DrawCallback dc = null;
        bool bIsDrawing = false;
        /// <summary>
        /// Unclamped value that drives both Opacity and the image index; it starts at 1.0.
        /// </summary>
        double OpacityValue = 1.0;
        private delegate void DrawCallback();

        bool drawEffect = false;
        #endregion PrivateMethod

        #region Constructor
        public StarTrekForm(Bitmap img, Point location)
        {
            // A null image leaves the form without any setup; the parameterless constructor ends
            // up on this path.
            if (img == null) return;
            SetStyle(ControlStyles.DoubleBuffer, true);

            InitializeComponent();

            // Pixelate with size 1 gives every pixel its own color, so index 7 is a plain copy.
            // Each lower index uses a block one pixel wider, up to 8 at index 0.
            _images.SetValue(img, 8);
            _images.SetValue(Pixelate(img, 1), 7);
            _images.SetValue(Pixelate(img, 2), 6);
            _images.SetValue(Pixelate(img, 3), 5);
            _images.SetValue(Pixelate(img, 4), 4);
            _images.SetValue(Pixelate(img, 5), 3);
            _images.SetValue(Pixelate(img, 6), 2);
            _images.SetValue(Pixelate(img, 7), 1);
            _images.SetValue(Pixelate(img, 8), 0);

            StartPosition = FormStartPosition.Manual;
            FormBorderStyle = FormBorderStyle.None;
            TopMost = true;
            ShowInTaskbar = false;
            DoubleBuffered = true;

            _originalPoint = location;

            if (img != null)
            {
                Left = _originalPoint.X;
                Top = _originalPoint.Y;
                // The window starts with zero size; UpdateLayeredWindow later gives it the
                // bitmap's size.
                Width = 0;
                Height = 0;
                // OnLoad reads these flags before the window is first shown.
                IsLayered = true;
                IsTransparent = true;
            }

            InitDefault();
        }

        public StarTrekForm(Bitmap img) : this(img, Point.Empty) { }
        public StarTrekForm() : this(null) { }
        #endregion Constructor

        #region Override methods
        protected override void Dispose(bool disposing)
        {
            if (_images != null)
            {
                for (Int32 i = 0; i < _images.Length; i++)
                {
                    if (_images[i] != null)
                        _images[i].Dispose();
                }
            }
            _images = null;

            base.Dispose(disposing);
        }

        protected override void OnLoad(EventArgs e)
        {
            // UpdateLayeredWindow needs WS_EX_LAYERED. Adding WS_EX_TRANSPARENT as well lets mouse
            // input pass through the window to whatever lies below.
            Int32 cpStyle = CreateParams.ExStyle;
            if (IsLayered)
            {
                cpStyle |= CustomWindowStyles.WS_EX_LAYERED;
            }

            if (IsTransparent)
            {
                cpStyle |= CustomWindowStyles.WS_EX_TRANSPARENT;
            }

            modWindows.SetWindowLong(Handle, CustomWindowStyles.GWL_EXSTYLE, cpStyle);

            base.OnLoad(e);
        }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            base.OnPaintBackground(e);

            if (_images == null) return;
            if (imgIndex < 0 | imgIndex >= _images.Length) return;

            Bitmap b = _images[imgIndex];
            if (b != null)
                e.Graphics.DrawImage(b, 0, 0, b.Width, b.Height);
            b = null;
        }
        #endregion Override methods

        #region Public methods
        public void Reset()
        {
            InitDefault();
            Drawing();
        }

        public void Timer(Random rnd)
        {
            // Skips the tick while a previous Drawing has not finished; the flag is cleared at the
            // end of Drawing.
            if (bIsDrawing) return;
            bIsDrawing = true;

            OpacityValue += Factor;
            drawEffect = (OpacityValue >= -0.0 && OpacityValue <= 1.0);

            // At -0.5 the direction turns upward and the form moves to a random spot, so the jump
            // happens while it is faded out. At 1.5 it turns downward. Starting at 1.0 with a step
            // of 0.05, it rises about 10 ticks, then falls about 40 to -0.5 and climbs back.
            if (OpacityValue <= -0.5)
            {
                Factor *= -1;
                RandomPosition(rnd);
            }
            else if (OpacityValue >= 1.5)
            {
                Factor *= -1;
            }

            Opacity = OpacityValue;

            // Maps opacity to an image index. For example, 1.0 gives 7.5 - 1 = 6.5, truncated to
            // 6; 0.2 gives 0.5, so 0; 1.3 gives 8.75, so 8. After clamping to 0..8, values below
            // about 0.27 show the coarsest image and values of 1.2 or more show the original.
            imgIndex = (int)((OpacityValue * 15 / 2) - 1);
            if (imgIndex < 0) imgIndex = 0;
            else if (imgIndex > 8) imgIndex = 8;

            Draw();
        }
        #endregion Public methods

        #region Private methods

        /// <summary>
        /// Returns to the captured position at full opacity with the coarsest image. Factor is left
        /// unchanged, so the next Timer call keeps the current direction.
        /// </summary>
        private void InitDefault()
        {
            Left = _originalPoint.X;
            Top = _originalPoint.Y;
            OpacityValue = 1.0;
            Opacity = OpacityValue;
            imgIndex = 0;
        }

        /// <summary>
        /// Copies the image, then walks it in pixelateSize squares within the rectangle. Each
        /// square is filled with the color at its center, with the sample pulled back inside the
        /// image at the right and bottom edges. With size 4, the square at x 0..3 takes the color
        /// at x 2; with size 1, every pixel keeps its own color.
        /// </summary>
        private static Bitmap Pixelate(Bitmap image, Rectangle rectangle, Int32 pixelateSize)
        {
            Bitmap pixelatedImage = new Bitmap(image.Width, image.Height);

            using (Graphics graphics = Graphics.FromImage(pixelatedImage))
                graphics.DrawImage(image, new Rectangle(0, 0, image.Width, image.Height),
                    new Rectangle(0, 0, image.Width, image.Height), GraphicsUnit.Pixel);

            for (Int32 x = rectangle.X; (x < (rectangle.X + rectangle.Width) && (x < image.Width)); x += pixelateSize)
            {
                for (Int32 y = rectangle.Y; (y < (rectangle.Y + rectangle.Height) && (y < image.Height)); y += pixelateSize)
                {
                    Int32 xx = pixelateSize / 2;
                    Int32 yy = pixelateSize / 2;
                    while (!(x + xx < image.Width)) xx--;
                    while (!(y + yy < image.Height)) yy--;

                    Color pixel = pixelatedImage.GetPixel(x + xx, y + yy);

                    for (Int32 xPixel = x; (xPixel < (x + pixelateSize) && (xPixel < image.Width)); xPixel++)
                    {
                        for (Int32 yPixel = y; (yPixel < (y + pixelateSize) && (yPixel < image.Height)); yPixel++)
                            pixelatedImage.SetPixel(xPixel, yPixel, pixel);
                    }
                }
            }
            return pixelatedImage;
        }

        private static Bitmap Pixelate(Bitmap image, Int32 blurSize)
        {
            return Pixelate(image, new Rectangle(0, 0, image.Width, image.Height), blurSize);
        }

        /// <summary>
        /// Selects the current image into a memory DC compatible with the window DC and hands it to
        /// UpdateLayeredWindow at the form's position. AlphaFormat 1 (AC_SRC_ALPHA) makes the
        /// bitmap's per-pixel alpha count, and SourceConstantAlpha scales the whole image by
        /// Opacity.
        /// </summary>
        private void Drawing()
        {
            if (_images == null) return;
            IntPtr screenDc = modWindows.GetWindowDC(Handle);
            IntPtr memDc = modWindows.CreateCompatibleDC(screenDc);

            IntPtr hBitmap = IntPtr.Zero;
            IntPtr oldBitmap = IntPtr.Zero;

            try
            {
                Bitmap bitmap = _images[imgIndex];
                hBitmap = bitmap.GetHbitmap(Color.FromArgb(0));

                oldBitmap = modWindows.SelectObject(memDc, hBitmap);

                SizeStruct size = new SizeStruct();
                size.X = bitmap.Width;
                size.Y = bitmap.Height;

                PointStruct pointSource = new PointStruct();
                pointSource.X = 0;
                pointSource.Y = 0;

                PointStruct topPos = new PointStruct();
                topPos.X = this.Left;
                topPos.Y = this.Top;

                BlendFunctionStruct blend = new BlendFunctionStruct();
                blend.BlendOp = 0;
                blend.BlendFlags = 0;
                blend.AlphaFormat = 1;
                blend.SourceConstantAlpha = (Byte)(Opacity * 255);

                modWindows.UpdateLayeredWindow(Handle, screenDc, ref topPos, ref size, memDc, ref pointSource, 0, ref blend, CustomLayeredWindowFlags.ULW_ALPHA);

                this.Invalidate();
                bitmap = null;
            }
            catch { }

            finally
            {
                if (screenDc != IntPtr.Zero)
                {
                    modWindows.ReleaseDC(Handle, screenDc);
                }
                // The old bitmap is selected back before DeleteObject, because GDI does not delete
                // a bitmap that is still selected into a DC.
                if (hBitmap != IntPtr.Zero)
                {
                    oldBitmap = modWindows.SelectObject(memDc, oldBitmap);
                    modWindows.DeleteObject(hBitmap);
                }

                modWindows.DeleteDC(memDc);
                GC.Collect();
            }

            bIsDrawing = false;
        }

        private void RandomPosition(Random rnd)
        {

            // Union of every screen's bounds. The new top-left corner can fall anywhere inside it,
            // so with several monitors the form may land on any of them.
            var totalSize = Screen.AllScreens.Select(screen => screen.Bounds).Aggregate(Rectangle.Union);
            this.Left = rnd.Next(totalSize.X, totalSize.Right);
            this.Top = rnd.Next(totalSize.Y, totalSize.Bottom);
        }

        private void Draw()
        {
            // Timer can be reached from a non-UI thread. In that case the draw is queued with
            // BeginInvoke and the caller does not wait for it.
            if (this.InvokeRequired)
            {
                if (dc == null) dc = new DrawCallback(Draw);

                try
                {
                    this.BeginInvoke(dc);
                }
                catch { }
                finally { }
            }
            else
            {
                Drawing();
            }
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            ClientSize = new Size(284, 262);
            Name = "LayeredForm";
            StartPosition = FormStartPosition.CenterScreen;
            ResumeLayout(false);

        }

        #endregion PrivateMethod
    }
}

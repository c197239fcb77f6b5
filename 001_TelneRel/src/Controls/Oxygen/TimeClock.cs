/*
 * Draws a digital clock face onto a caller-supplied Graphics: a ring of twelve marks, a trail of
 * second dots, large digit pairs with a separator, a smaller digit pair below, and an optional
 * image above the centre. Resize must run first. It computes the centre, radii and text heights,
 * rebuilds the fonts, measures glyphs with the Graphics given to the constructor, and stores every
 * digit and image rectangle. Paint only reads that cached layout plus Time and the colours. The
 * Font and ImagePath setters rebuild fonts and load the image at once. Dispose and the finalizer
 * both release the image, that Graphics, the StringFormat and the fonts through DeInit.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Windows.Forms;

namespace TelneRel.Controls.Oxygen
{
    public class TimeClock : IDisposable
    {
        /// <summary>
        /// Graphics kept from the constructor and used only to measure digit glyphs in Resize.
        /// DeInit disposes it.
        /// </summary>
        private Graphics objGraphics;
        // Layout dimension.
        private double STEP_SEPARATOR;
        /// <summary>
        /// Radius of each of the twelve ring marks. _radiusFiveSeconds is the distance from the
        /// centre to the centres of those marks.
        /// </summary>
        private double RADIUS_FIVE_SECONDS;
        /// <summary>
        /// Radius basis for the second dots. _radiusSeconds is the distance from the centre to
        /// their centres, inside the mark ring.
        /// </summary>
        private double RADIUS_SECONDS;
        private double _radiusFiveSeconds;
        private double _radiusSeconds;
        /// <summary>
        /// Clock centre in the coordinates of the rectangle passed to Resize.
        /// </summary>
        private float _centerX;
        private float _centerY;
        // The magic font height numbers.
        private float _TextTimeHeight;
        private float _TextSecondsHeight;
        // The text location.
        private Rectangle _rectDigit1;
        private Rectangle _rectDigit2;
        /// <summary>
        /// Rectangle for the separator glyph, centred on the clock centre; the four digit
        /// rectangles are placed around it.
        /// </summary>
        private Rectangle _rectDigitDP;
        private Rectangle _rectDigit3;
        private Rectangle _rectDigit4;
        private Rectangle _rectDigitSec1;
        private Rectangle _rectDigitSec2;
        // The text font.
        private Font _fontTextTime;
        private Font _fontTextSeconds;
        // The image.
        private Image _image = null;
        /// <summary>
        /// Box above the centre that the image is fitted into. _imageSize is the fitted size that
        /// DrawImage uses.
        /// </summary>
        private Rectangle _rectImage;
        private Size _imageSize;

        // Miscellaneous
        private StringFormat sf;

        #region public property

        /// <summary>
        /// Gets or sets the display style of clock.
        /// </summary>
        public ClockStyle ClockStyle
        {
            get { return _style; }
            set { _style = value; }
        }

        /// <summary>
        /// Gets or sets the path of image to show.
        /// </summary>
        [Editor(typeof(System.Windows.Forms.Design.ComponentEditorForm), typeof(System.Drawing.Design.UITypeEditor)), Browsable(false)]
        public string ImagePath
        {
            get { return _imagePath; }
            // Loads the file immediately, so ImageVisible must already be true and the file must
            // exist for anything to load.
            set { _imagePath = value; ChangeImage(); }
        }

        /// <summary>
        /// Gets or sets whether show image or not.
        /// </summary>
        public bool ImageVisible
        {
            get { return _ImageVisible; }
            // Read both when an image path is set and at every Paint. Turning it on later does not
            // load an image whose path was set while it was off.
            set { _ImageVisible = value; }
        }

        /// <summary>
        /// Gets or sets the color of text in the top.
        /// </summary>
        public Color ColorTextTime
        {
            get { return _colorTextTime; }
            set { _colorTextTime = value; }
        }

        /// <summary>
        /// Gets or sets the color of text in the bottom.
        /// </summary>
        public Color ColorTextSeconds
        {
            get { return _colorTextSeconds; }
            set { _colorTextSeconds = value; }
        }

        /// <summary>
        /// Gets or sets the color of second-ball.
        /// </summary>
        public Color ColorSeconds
        {
            get { return _ColorSeconds; }
            set { _ColorSeconds = value; }
        }

        /// <summary>
        /// Gets or sets the color of five-secend-ball.
        /// </summary>
        public Color ColorFiveSeconds
        {
            get { return _ColorFiveSeconds; }
            set { _ColorFiveSeconds = value; }
        }

        /// <summary>
        /// Gets or sets the font.
        /// </summary>
        public Font Font
        {
            get { return _Font; }
            // The previous font object is disposed before the new one is stored, so a font handed
            // in earlier must not be used after it is replaced. The derived fonts are then rebuilt
            // from the text heights of the last Resize.
            set
            {
                if (_Font != null) _Font.Dispose();
                _Font = value;
                FontCalculate();
            }
        }

        /// <summary>
        /// Gets or sets the time.
        /// </summary>
        public TimeSpan Time
        {
            get { return _TimeSpan; }
            // Stored only. The new time shows on the next Paint.
            set { _TimeSpan = value; }
        }

        /// <summary>
        /// Gets or sets the format of time.
        /// </summary>
        public ClockTimeFormat TimeFormat
        {
            get { return _TimeFormat; }
            set { _TimeFormat = value; }
        }

        #endregion

        #region private part

        private ClockStyle _style = ClockStyle.SingleStyle;
        private string _imagePath;
        private bool _ImageVisible = true;
        private Color _colorTextTime = Color.White;
        private Color _colorTextSeconds = Color.White;
        private Color _ColorSeconds = Color.Yellow;
        private Color _ColorFiveSeconds = Color.White;
        private Font _Font;
        private TimeSpan _TimeSpan;
        private ClockTimeFormat _TimeFormat = ClockTimeFormat.HHmmss;//HHmmss,mmssff

        /// <summary>
        /// The StringFormat right-aligns each glyph horizontally and centres it vertically within
        /// its digit rectangle.
        /// </summary>
        public TimeClock(Graphics g)
        {
            objGraphics = g;
            _TimeFormat = ClockTimeFormat.HHmmss;
            sf = new StringFormat();
            sf.LineAlignment = StringAlignment.Center;
            sf.Alignment = StringAlignment.Far;
            sf.FormatFlags = StringFormatFlags.FitBlackBox;
            sf.FormatFlags = StringFormatFlags.NoClip;
        }

        /// <summary>
        /// Runs the same release as Dispose when the object is collected without being disposed.
        /// </summary>
        ~TimeClock()
        {
            DeInit();
        }

        /// <summary>
        /// Paints current image to screen.
        /// </summary>
        public void Paint(Graphics g)
        {
            if (g == null) return;
            GraphicsState gs = g.Save();
            try
            {
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                g.InterpolationMode = InterpolationMode.HighQualityBilinear;
                g.CompositingQuality = CompositingQuality.HighQuality;
                g.PixelOffsetMode = PixelOffsetMode.HighQuality;
                g.SmoothingMode = SmoothingMode.AntiAlias;
                DrawFiveSeconds(g);
                DrawTime(g);
                DrawTextTime(g);
                DrawImage(g);
            }
            finally { if (g != null && gs != null) g.Restore(gs); }
            g = null; gs = null;
        }

        /// <summary>
        /// Changes the layout.
        /// </summary>
        public void Resize(Point objLocation,Size objSize)
        {
            if (objGraphics == null) return;
            _centerX = objLocation.X + (objSize.Width / 2f);
            _centerY = objLocation.Y + (objSize.Height / 2f);
            float halfWidth = objSize.Width / 2f;
            float halfHeight = objSize.Height / 2f;
            // Small spacing unit that scales with width. Example: width 200 gives 100/175, about
            // 0.57.
            STEP_SEPARATOR = halfWidth / 175;
            // Layout follows the shorter half-dimension so the ring fits inside the rectangle.
            // Example: half-dimensions 100 and 150 give a mark radius of 100/30, about 3.33, and a
            // ring radius of 100 - 5 = 95.
            if (halfWidth < halfHeight)
            {
                RADIUS_FIVE_SECONDS = halfWidth / 30;
                _radiusFiveSeconds = _centerX - objLocation.X - (RADIUS_FIVE_SECONDS * 1.5);
            }
            else
            {
                RADIUS_FIVE_SECONDS = halfHeight / 34;
                _radiusFiveSeconds = _centerY - objLocation.Y - (RADIUS_FIVE_SECONDS * 1.5);
            }
            // Continuing the example: RADIUS_SECONDS is 3.0, the second-dot ring is 95 - 6.67,
            // about 88.3. The text heights are 95*4/9, about 42.2, and 95/3, about 31.7, each
            // trimmed slightly for a bold font.
            RADIUS_SECONDS = RADIUS_FIVE_SECONDS * 0.9;
            _radiusSeconds = _radiusFiveSeconds - (RADIUS_FIVE_SECONDS * 2);
            _TextTimeHeight = (float)(_radiusFiveSeconds) * 4 / 9 + (_Font != null && (_Font.Style & FontStyle.Bold) > 0 ? -0.75f : 0);
            _TextSecondsHeight = (float)(_radiusFiveSeconds) * 2 / 6 + (_Font != null && (_Font.Style & FontStyle.Bold) > 0 ? -0.25f : 0);
            int intX = (int)(_centerX - (_radiusSeconds * Math.Cos(AngleToRadius(30))));
            int intY;
            SizeF size,size2;
            // The image box comes from a 30-degree point on the second-dot ring. With r 88.3, cos
            // 30 gives 76.5 and sin 30 gives 44.2, so the box is about 40 wide and 73 high,
            // starting 76 left of centre.
            float width = Convert.ToSingle(_radiusSeconds * Math.Sin(AngleToRadius(30)) - RADIUS_FIVE_SECONDS);
            float height = Convert.ToSingle(_radiusSeconds * Math.Cos(AngleToRadius(30)) - RADIUS_FIVE_SECONDS);

            _rectImage = new Rectangle(intX, (int)(_centerY + height - _radiusSeconds * 2 + RADIUS_FIVE_SECONDS + STEP_SEPARATOR * 2), (int)width, (int)height);
            ResizeImage();
            FontCalculate();
            size2 = _fontTextTime != null ? objGraphics.MeasureString(":", _fontTextTime) : objSize;
            intX = (int)(_centerX - (size2.Width / 2));
            intY = (int)(_centerY - (size2.Height / 2));
            _rectDigitDP = new Rectangle(intX, intY, (int)size2.Width, (int)size2.Height);

            // Digits 2 and 3 flank the centre, nudged by fractions of the separator width. Digits
            // 1 and 4 sit one digit width further out, plus STEP_SEPARATOR.
            size = _fontTextTime != null ? objGraphics.MeasureString("0", _fontTextTime) : objSize;
            intY = (int)(_centerY - (size.Height / 2));
            intX = (int)(_centerX - size.Width + (size2.Width / 12));
            _rectDigit2 = new Rectangle(intX, intY, (int)size.Width, (int)size.Height);
            intX = (int)(_centerX - (size2.Width / 8));
            _rectDigit3 = new Rectangle(intX, intY, (int)size.Width, (int)size.Height);
            intX = (int)(_centerX - (size.Width * 3 / 2) + (size2.Width / 12));
            _rectDigit1 = new Rectangle((int)(intX - STEP_SEPARATOR), intY, (int)size.Width, (int)size.Height);
            intX = (int)(_centerX + (size.Width / 2) - (size2.Width / 12));
            _rectDigit4 = new Rectangle((int)(intX + STEP_SEPARATOR), intY, (int)size.Width, (int)size.Height);

            // The seconds pair sits below the centre at half a digit height minus half the seconds
            // text height, side by side around the centre.
            size = _fontTextSeconds != null ? objGraphics.MeasureString("0", _fontTextSeconds) : objSize;
            intY = (int)(_centerY + (size.Height / 2) - (_TextSecondsHeight / 2));
            intX = (int)(_centerX - (size.Width * 3 / 4));
            _rectDigitSec1 = new Rectangle(intX, intY, (int)size.Width, (int)size.Height);
            intX = (int)(_centerX - (size.Width / 4));
            _rectDigitSec2 = new Rectangle((int)(intX + STEP_SEPARATOR), intY, (int)size.Width, (int)size.Height);
        }

        /// <summary>
        /// Lays out the clock at origin (0,0) within the given size.
        /// </summary>
        public void Resize(Size objSize)
        {
            Resize(new Point(0, 0), objSize);
        }

        public void Dispose()
        {
            DeInit();
        }

        /// <summary>
        /// The image, measuring Graphics and StringFormat are nulled after disposal so a second
        /// call skips them. Any exception during release is swallowed by the empty catch.
        /// </summary>
        private void DeInit()
        {
            try
            {
                if (_image != null)
                {
                    _image.Dispose();
                    _image = null;
                }
                if (objGraphics != null)
                {
                    objGraphics.Dispose();
                    objGraphics = null;
                }
                if (sf != null)
                {
                    sf.Dispose();
                    sf = null;
                }
                if (_Font != null) _Font.Dispose();
                if (_fontTextTime != null) _fontTextTime.Dispose();
                if (_fontTextSeconds != null) _fontTextSeconds.Dispose();
            }
            catch { }
        }

        /// <summary>
        /// Nothing happens until a base font is set. Each derived font takes the base font's
        /// family, style, unit and charset, at the height from Resize. Before Resize has run the
        /// heights are 0, so the base font itself is used. A previous derived font is disposed only
        /// when it is a separate object from the base font.
        /// </summary>
        private void FontCalculate()
        {
            if (_Font == null) return;
            if (_TextTimeHeight > 0)
            {
                if (_fontTextTime != null && _fontTextTime != _Font) _fontTextTime.Dispose();
                _fontTextTime = new Font(_Font.FontFamily,
                                            _TextTimeHeight,
                                            _Font.Style,
                                            _Font.Unit,
                                            _Font.GdiCharSet);
            }
            else
            {
                // From here on both fields can hold the same object as _Font, so DeInit may
                // dispose that object more than once.
                _fontTextTime = _Font;
            }
            if (_TextSecondsHeight > 0)
            {
                if (_fontTextSeconds != null && _fontTextSeconds != _Font) _fontTextSeconds.Dispose();
                _fontTextSeconds = new Font(_Font.FontFamily,
                                                _TextSecondsHeight,
                                                _Font.Style,
                                                _Font.Unit,
                                                _Font.GdiCharSet);
            }
            else
            {
                _fontTextSeconds = _Font;
            }
        }

        /// <summary>
        /// Changes the image.
        /// </summary>
        private void ChangeImage()
        {
            if (!_ImageVisible) return;
            if (!File.Exists(_imagePath)) return;
            try
            {
                _image = Image.FromFile(_imagePath);
                ResizeImage();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Resize the images.
        /// </summary>
        private void ResizeImage()
        {
            if (_image == null) return;
            if (_image.Height > _image.Width)
            {
                if ((double)_image.Width / _image.Height > ((double)_rectImage.Width) / _rectImage.Height)
                {
                    _imageSize = new Size(_rectImage.Width, (int)(_rectImage.Width * _image.Height) / _image.Width);
                }
                else
                {
                    _imageSize = new Size((int)(_rectImage.Height * _image.Width) / _image.Height, _rectImage.Height);
                }
            }
            else
            {
                if ((double)_image.Width / _image.Height > ((double)_rectImage.Width) / _rectImage.Height)
                {
                    _imageSize = new Size(_rectImage.Width, (int)(_rectImage.Width * _image.Height) / _image.Width);
                }
                else
                {
                    _imageSize = new Size((int)(_rectImage.Height * _image.Width) / _image.Height, _rectImage.Height);
                }
            }
        }

        /// <summary>
        /// Draws a blend-circle.
        /// </summary>
        private void DrawBlendCircle(ref Graphics g, Color col, Rectangle rect)
        {
            using (GraphicsPath gpth = new GraphicsPath())
            {
                gpth.AddEllipse(rect);
                using (PathGradientBrush pgb = new PathGradientBrush(gpth))
                {
                    pgb.SurroundColors = new Color[] { col };
                    if (col == Color.White)
                    {
                        pgb.CenterColor = Color.Transparent;
                    }
                    else
                    {
                        pgb.CenterColor = Color.White;
                    }
                    pgb.CenterPoint = new Point((int)(rect.Left + rect.Width / 3.0), (int)(rect.Top + rect.Height / 3.0));
                    g.FillEllipse(pgb, rect);
                }
                gpth.Reset();
            }
        }

        /// <summary>
        /// Draw five-seconds-ball.
        /// </summary>
        private void DrawFiveSeconds(Graphics g)
        {
            Rectangle rect;
            for (int time = 0; time <= 360; time += 30)
            {
                rect = new Rectangle((int)(_centerX + (_radiusFiveSeconds * Math.Cos(AngleToRadius(time))) - RADIUS_FIVE_SECONDS), (int)(_centerY + (_radiusFiveSeconds * Math.Sin(AngleToRadius(time))) - RADIUS_FIVE_SECONDS), (int)(2 * RADIUS_FIVE_SECONDS), (int)(RADIUS_FIVE_SECONDS * 2));
                if (_style == ClockStyle.SingleStyle)
                {
                    using (SolidBrush sb = new SolidBrush(_ColorFiveSeconds))
                    {
                        g.FillEllipse(sb, rect);
                    }
                }
                else if (_style == ClockStyle.BlendStyle)
                {
                    DrawBlendCircle(ref g, _ColorFiveSeconds, rect);
                }
            }
        }

        /// <summary>
        /// Draw seconds-ball.
        /// </summary>
        private void DrawTime(Graphics g)
        {
            int second = _TimeSpan.Seconds;
            Rectangle rect;
            double angle;
            // One dot per second from 0 up to the current second, shifted by -90 degrees so 0 is
            // at the top. Example: 15 seconds draws 16 dots from the top round to the right-hand
            // side.
            for (int time = 0; time <= second * 6; time += 6)
            {
                angle = AngleToRadius(time - 90);
                rect = new Rectangle((int)(_centerX + (_radiusSeconds * Math.Cos(angle)) - (RADIUS_SECONDS * 3 / 4)), (int)(_centerY + (_radiusSeconds * Math.Sin(angle)) - (RADIUS_SECONDS * 3 / 4)), (int)(RADIUS_SECONDS * 3 / 2), (int)(RADIUS_SECONDS * 3 / 2));
                if (_style == ClockStyle.SingleStyle)
                {
                    using (SolidBrush sb = new SolidBrush(_ColorSeconds))
                    {
                        g.FillEllipse(sb, rect);
                    }
                }
                else if (_style == ClockStyle.BlendStyle)
                {
                    DrawBlendCircle(ref g, _ColorSeconds, rect);
                }
            }
        }

        /// <summary>
        /// Draw text.
        /// </summary>
        private void DrawTextTime(Graphics g)
        {
            if (_fontTextTime == null) return;
            string text;
            int num;
            string str;
            using (SolidBrush sb = new SolidBrush(_colorTextTime))
            {
                text = (int)(_TimeFormat) == (int)ClockTimeFormat.HHmmss ? ":" : _TimeFormat == ClockTimeFormat.mmssff ? "." : string.Empty;
                if (!string.IsNullOrEmpty(text)) g.DrawString(text, _fontTextTime, sb, _rectDigitDP, sf);
                num = (int)(_TimeFormat) == (int)ClockTimeFormat.HHmmss ? _TimeSpan.Hours : _TimeFormat == ClockTimeFormat.mmssff ? _TimeSpan.Minutes : 0;
                // {0:d2} pads to at least two digits and only the first two characters are drawn,
                // one per rectangle. Example: 7 shows as 0 and 7.
                text = string.Format("{0:d2}", num);
                str = text.Substring(0, 1);
                g.DrawString(str, _fontTextTime, sb, _rectDigit1, sf);
                str = text.Substring(1, 1);
                g.DrawString(str, _fontTextTime, sb, _rectDigit2, sf);
                num = (int)(_TimeFormat) == (int)ClockTimeFormat.HHmmss ? _TimeSpan.Minutes : _TimeFormat == ClockTimeFormat.mmssff ? _TimeSpan.Seconds : 0;
                text = string.Format("{0:d2}", num);
                str = text.Substring(0, 1);
                g.DrawString(str, _fontTextTime, sb, _rectDigit3, sf);
                str = text.Substring(1, 1);
                g.DrawString(str, _fontTextTime, sb, _rectDigit4, sf);
            }
            if (_fontTextSeconds == null) return;
            using (SolidBrush sb = new SolidBrush(_colorTextSeconds))
            {
                // The small line shows seconds for HHmmss or milliseconds for mmssff. Example: 345
                // milliseconds formats as 345, of which only 3 and 4 are drawn.
                num = (int)(_TimeFormat) == (int)ClockTimeFormat.HHmmss ? _TimeSpan.Seconds : _TimeFormat == ClockTimeFormat.mmssff ? _TimeSpan.Milliseconds : 0;
                text = string.Format("{0:d2}", num);
                str = text.Substring(0, 1);
                g.DrawString(str, _fontTextSeconds, sb, _rectDigitSec1, sf);
                str = text.Substring(1, 1);
                g.DrawString(str, _fontTextSeconds, sb, _rectDigitSec2, sf);
            }
        }

        /// <summary>
        /// Draw image.
        /// </summary>
        private void DrawImage(Graphics g)
        {
            if (!_ImageVisible) return;
            if (_image == null) return;
            g.DrawImage(_image, new RectangleF(Convert.ToSingle(_centerX - (_imageSize.Width / 2.0)), Convert.ToSingle(_rectImage.Y + (_rectImage.Height / 2.0) - (_imageSize.Height / 2.0)), _imageSize.Width, _imageSize.Height));
        }

        /// <summary>
        /// Converting the angle to radius.
        /// </summary>
        private double AngleToRadius(double angle)
        {
            return ((angle * 2 * Math.PI) / 360);
        }

        #endregion

    }
}

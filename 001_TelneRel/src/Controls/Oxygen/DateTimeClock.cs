/*
 * Draws a digital clock face with GDI+: a ring of dots marking each five-second position, an inner
 * ring of dots that fills up to the current second, the time and date text in the middle, an
 * optional AM/PM line and an optional image. Resize must run before Paint, because it computes the
 * center, ring radii, dot sizes, scaled fonts, text rectangles and image box that the Draw methods
 * read from fields. Paint only reads those fields and Datetime, so after changing Font, the
 * patterns or the size, Resize has to run again for the layout to follow. The Graphics given to
 * the constructor is used only to measure text and is disposed along with the fonts, image and
 * StringFormat in Dispose or the finalizer.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Security.Permissions;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
namespace TelneRel.Controls.Oxygen
{
    /// <summary>
    /// Not a Control: it paints onto whatever Graphics is passed to Paint, so the caller decides
    /// when to redraw and must keep calling Paint for the seconds ring to advance.
    /// </summary>
    public class DateTimeClock:IDisposable
    {
        #region Private Grobal Variables
        private Graphics objGraphics;
        #endregion
        #region Rendering Variables
        /// <summary>
        /// Set by Resize to centerX / 175 and used only to nudge the image box down by two steps.
        /// </summary>
        private double STEP_SEPARATOR = 0;
        /// <summary>
        /// Radius of each five-second dot, while _radiusFiveSeconds is the radius of the ring those
        /// dots sit on.
        /// </summary>
        private double RADIUS_FIVE_SECONDS = 0;
        /// <summary>
        /// Second dots use 0.9 of the five-second dot radius and sit on the smaller ring in
        /// _radiusSeconds.
        /// </summary>
        private double RADIUS_SECONDS = 0;
        private double _radiusFiveSeconds;
        private double _radiusSeconds;
        private float _centerX;
        private float _centerY;
        /// <summary>
        /// Font heights derived from the ring radius; both stay 0 until the first Resize, which
        /// makes FontCalculate fall back to _Font itself.
        /// </summary>
        private float _TextTimeHeight;
        private float _TextDateHeight;
        private RectangleF _rectAMPM;
        private RectangleF _rectTime;
        private RectangleF _rectDate;
        private Font _fontTextTime;
        private Font _fontTextDate;
        private Rectangle _rectImage;
        private Size _imageSize;
        private StringFormat sf = null;
        #endregion
        #region Property Variables
        private string _imagePath;
        private Image _image = null;
        private bool ampmVisible = false;
        #endregion
        #region Property
        public ClockStyle ClockStyle
        {
            get { return _style; }
            set { _style = value; }
        }
        /// <summary>
        /// The setter loads the file at once through ChangeImage, but only if ImageVisible is
        /// already true and the file exists; turning ImageVisible on later does not load it.
        /// </summary>
        [EditorAttribute(typeof(System.Windows.Forms.Design.ComponentEditorForm), typeof(System.Drawing.Design.UITypeEditor)), Browsable(false)]
        public string ImagePath
        {
            get { return _imagePath; }
            set { _imagePath = value; ChangeImage(); }
        }
        public bool ImageVisible
        {
            get { return _ImageVisible; }
            set { _ImageVisible = value; }
        }
        /// <summary>
        /// 時間文字顏色
        /// </summary>
        public Color ColorTextTime
        {
            get { return _colorTextTime; }
            set { _colorTextTime = value; }
        }
        /// <summary>
        /// 日期文字顏色
        /// </summary>
        public Color ColorTextDate
        {
            get { return _colorTextDate; }
            set { _colorTextDate = value; }
        }
        /// <summary>
        /// 秒刻度顏色
        /// </summary>
        public Color ColorSeconds
        {
            get { return _ColorSeconds; }
            set { _ColorSeconds = value; }
        }
        /// <summary>
        /// 5秒刻度顏色
        /// </summary>
        public Color ColorFiveSeconds
        {
            get { return _ColorFiveSeconds; }
            set { _ColorFiveSeconds = value; }
        }
        /// <summary>
        /// 時間文字的字型
        /// </summary>
        public Font Font
        {
            get { return _Font; }
            // The previous font is disposed before the new one is stored, so the clock takes
            // ownership of any font assigned here and the caller should not dispose or share it;
            // the scaled fonts are rebuilt from the heights of the last Resize.
            set { if (_Font != null)_Font.Dispose(); _Font = value; FontCalculate(); }
        }
        /// <summary>
        /// 同步日期時間
        /// </summary>
        public DateTime Datetime
        {
            // Only stored: the first value is the construction time, and nothing here advances it,
            // so the caller sets it each tick before Paint.
            get { return _datetime; }
            set { _datetime = value; }
        }
        /// <summary>
        /// 時間日期的文字格式
        /// </summary>
        public string LongTimePattern
        {
            get { return longTimePattern; }
            set
            {
                longTimePattern = value;
                // A lowercase h means a 12-hour clock, so "hh:mm:ss" turns the AM/PM line on and
                // the default "HH:mm:ss" leaves it off; a null pattern throws here.
                ampmVisible = longTimePattern.Contains("h") | longTimePattern.Contains("hh");

            }
        }
        /// <summary>
        /// 短日期格式
        /// </summary>
        public string ShortDatePattern
        {
            get { return shortDatePattern; }
            set { shortDatePattern = value; }
        }
        #endregion

        #region Constructor & Destructor
        /// <summary>
        /// The Graphics is kept only for MeasureString in Resize; the StringFormat centers text
        /// both ways inside the rectangles Resize builds.
        /// </summary>
        public DateTimeClock(Graphics g)
        {
            objGraphics = g;
            sf = new StringFormat();
            sf.LineAlignment = StringAlignment.Center;
            sf.Alignment = StringAlignment.Center;
            sf.FormatFlags = StringFormatFlags.FitBlackBox;
            sf.FormatFlags = StringFormatFlags.NoClip;

        }
        /// <summary>
        /// Runs DeInit on finalization, which disposes the measuring Graphics, the StringFormat,
        /// the image and the fonts.
        /// </summary>
        ~DateTimeClock()
        {
            DeInit();
        }
        #endregion

        #region Public Function
        /// <summary>
        /// 主畫程式
        /// </summary>
        /// <param name="g"></param>
        public void Paint(Graphics g)
        {
            if (g == null) return;
#pragma warning disable
            // Saving and restoring the state keeps the quality settings set below from leaking
            // into the caller's Graphics.
            System.Drawing.Drawing2D.GraphicsState objState = g.Save();
            try
            {
                //Design Graphic Class Parameters
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBilinear;
                g.CompositingQuality = System.Drawing.Drawing2D.CompositingQuality.HighQuality;
                g.PixelOffsetMode = System.Drawing.Drawing2D.PixelOffsetMode.HighQuality;
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
                // The order sets the stacking: five-second dots, then the seconds, then text, with
                // the image drawn last and on top.
                DrawFiveSeconds(g);
                DrawTime(g);
                DrawTextTime(g);
                DrawImage(g);
            }
            finally
            {
                if (g != null && objState != null) g.Restore(objState);
            }
            g = null; objState = null;
        }
        /// <summary>
        /// 大小縮放
        /// </summary>
        /// <param name="objLocation"></param>
        /// <param name="objSize"></param>
        public void Resize(Point objLocation, Size objSize)
        {
            // After Dispose the measuring Graphics is null, so Resize then does nothing and the
            // previous layout stays.
            if (objGraphics == null) return;
            //Rendering Variables
            _centerX = objLocation.X + objSize.Width / 2f;
            _centerY = objLocation.Y + objSize.Height / 2f;
            STEP_SEPARATOR = _centerX / 175;
            //1/5秒的刻度
            if (_centerX < _centerY)
            {
                RADIUS_FIVE_SECONDS = _centerX / 30;
                _radiusFiveSeconds = _centerX - objLocation.X - (RADIUS_FIVE_SECONDS * 1.5);
            }
            else
            {
                RADIUS_FIVE_SECONDS = _centerY / 34;
                _radiusFiveSeconds = _centerY - objLocation.Y - (RADIUS_FIVE_SECONDS * 1.5);
            }
            //1秒的刻度
            RADIUS_SECONDS = RADIUS_FIVE_SECONDS * 0.9;
            // The seconds ring sits two five-second dot radii inside the outer ring: 143.38 − 8.82
            // ≈ 134.56 in the example.
            _radiusSeconds = _radiusFiveSeconds - (RADIUS_FIVE_SECONDS * 2);
            // Time text is a sixth of the outer diameter (≈ 47.79 in the example) and date text a
            // fifth of the radius (≈ 28.68), each trimmed slightly for bold fonts.
            _TextTimeHeight =  ((float)_radiusFiveSeconds * 2f) / 6f + ((_Font != null && (_Font.Style & FontStyle.Bold) > 0) ? (-0.75f) : 0);
            _TextDateHeight = ((float)_radiusFiveSeconds * 1f) / 5f + ((_Font != null && (_Font.Style & FontStyle.Bold) > 0) ? (-0.25f) : 0);


            float X;
            float Y;
            // Left edge of the image box lies where the seconds ring meets 30°: 175 − 134.56 × cos
            // 30° ≈ 58 in the example.
            X = (int)(_centerX - (_radiusSeconds * Math.Cos(AngleToRadius(30))));
            string strText;
            SizeF objSizeTime;
            SizeF objSizeDate;
            // Box width is the ring's sine at 30° minus one dot radius and height its cosine minus
            // one dot radius: about 62 by 112 in the example.
            float wHalf = System.Convert.ToSingle((_radiusSeconds * Math.Sin(AngleToRadius(30))) - RADIUS_FIVE_SECONDS);
            float dblHalf = System.Convert.ToSingle((_radiusSeconds * Math.Cos(AngleToRadius(30))) - RADIUS_FIVE_SECONDS);
            _rectImage = new Rectangle((int)X, (int)(_centerY + dblHalf - (2 * _radiusSeconds) + RADIUS_FIVE_SECONDS + (STEP_SEPARATOR * 2)), (int)wHalf, (int)dblHalf);
            // Both depend on the box and heights just computed, so they must come after them.
            ResizeImage();
            FontCalculate();
            //Reset Control Size And Location
            strText = _datetime.ToString(longTimePattern);
            objSizeTime = _fontTextTime != null ? objGraphics.MeasureString(strText, _fontTextTime, objLocation, sf) : objSize;
            strText = _datetime.ToString(shortDatePattern);
            objSizeDate = _fontTextDate != null ? objGraphics.MeasureString(strText, _fontTextDate, objLocation, sf) : objSize;
            // The time sits one date-line above center, the date starts a third of a date-line
            // above the time's bottom, and the AM/PM line is placed directly above the time.
            X = _centerX - objSizeTime.Width / 2f;
            Y = _centerY - objSizeDate.Height;
            _rectTime = new RectangleF(X, Y, objSizeTime.Width, objSizeTime.Height);
            X = _centerX - objSizeDate.Width / 2f;
            Y = _centerY + objSizeTime.Height - objSizeDate.Height * 4f / 3f;
            _rectDate = new RectangleF(X, Y, objSizeDate.Width, objSizeDate.Height);
            X = _centerX - objSizeDate.Width / 2f;
            Y = _centerY -objSizeDate.Height * 2f;
            _rectAMPM = new RectangleF(X, Y, objSizeDate.Width, objSizeDate.Height);

        }
        /// <summary>
        /// 大小縮放
        /// </summary>
        /// <param name="objSize"></param>
        public void Resize(Size objSize)
        {
            // Same layout anchored at the origin.
            Resize(new Point(0, 0), objSize);
        }
        public void Dispose()
        {
            DeInit();

        }
        #endregion
        #region Private and Hide Function
        /// <summary>
        /// Frees every GDI+ object the clock holds, including the Graphics from the constructor;
        /// any exception during disposal is swallowed.
        /// </summary>
        void DeInit()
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
                if (_fontTextDate != null) _fontTextDate.Dispose();
            }
            catch { }
        }
        /// <summary>
        /// Builds the time and date fonts from _Font's family, style, unit and charset at the
        /// heights from Resize, e.g. 47.79 units for the time in the example. A height of 0 reuses
        /// _Font itself, which is why the disposal checks skip an object that is _Font.
        /// </summary>
        void FontCalculate()
        {
            if (_Font == null ) return;
            if (_TextTimeHeight > 0)
            {
                if (_fontTextTime != null && _fontTextTime != _Font) _fontTextTime.Dispose();
                _fontTextTime = new Font(_Font.FontFamily, _TextTimeHeight, _Font.Style, _Font.Unit, _Font.GdiCharSet);
            }
            else
            {
                _fontTextTime = _Font;
            }
            if(_TextDateHeight > 0){
                if (_fontTextDate != null && _fontTextDate != _Font) _fontTextDate.Dispose();
                _fontTextDate = new Font(_Font.FontFamily, _TextDateHeight, _Font.Style, _Font.Unit, _Font.GdiCharSet);
            }
            else
            {
                _fontTextDate = _Font;
            }
        }
        /// <summary>
        /// A load failure is swallowed and leaves _image as it was.
        /// </summary>
        void ChangeImage()
        {
            if (!_ImageVisible) return;
            if (!System.IO.File.Exists(_imagePath)) return;
            try
            {
                _image = Image.FromFile(_imagePath);
                ResizeImage();
            }
            catch { }
        }
        /// <summary>
        /// Fits the image into _rectImage keeping its aspect ratio: when the image is relatively
        /// wider than the box, the width fills; otherwise the height does. Example: 200x100 (ratio
        /// 2) into 62x112 (ratio 0.55) fills the width, giving 62x31 after integer division.
        /// </summary>
        void ResizeImage()
        {
            if (_image == null) return;
            if (_image.Height > _image.Width)
            {
                if (((double)_image.Width / (double)_image.Height) > ((double)_rectImage.Width / (double)_rectImage.Height))
                {
                    _imageSize = new Size(_rectImage.Width, _rectImage.Width * _image.Height / _image.Width);
                }
                else
                {
                    _imageSize = new Size(_rectImage.Height * _image.Width / _image.Height, _rectImage.Height);
                }
            }
            else
            {
                if (((double)_image.Width / (double)_image.Height) > ((double)_rectImage.Width / (double)_rectImage.Height))
                {
                    _imageSize = new Size(_rectImage.Width, _rectImage.Width * _image.Height / _image.Width);
                }
                else
                {
                    _imageSize = new Size(_rectImage.Height * _image.Width / _image.Height, _rectImage.Height);
                }
            }

        }
        /// <summary>
        /// Radial gradient from the given color at the rim to white at the center, or to
        /// transparent when the color is white so the dot still shows shading; the center sits a
        /// third in from the top-left as a highlight.
        /// </summary>
        void DrawBlendCircle(ref Graphics g, Color col, Rectangle rect)
        {
            using (GraphicsPath gp = new GraphicsPath())
            {
                gp.AddEllipse(rect);
                using (PathGradientBrush pgb = new PathGradientBrush(gp))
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
                    pgb.CenterPoint = new Point((int)(rect.Left + (double)rect.Width / 3.0), (int)(rect.Top + (double)rect.Height / 3.0));
                    g.FillEllipse(pgb, rect);
                }
                gp.Reset();
            }
        }
        /// <summary>
        /// Angles start at 3 o'clock because no −90° offset is applied, and step clockwise since
        /// screen y grows downward; a style other than the two handled draws nothing.
        /// </summary>
        void DrawFiveSeconds(System.Drawing.Graphics g)
        {
            Rectangle objRect;
            for (int i = 0; i <= 360; i += 30)
            {
                objRect = new Rectangle((int)(_centerX + _radiusFiveSeconds * Math.Cos(AngleToRadius(i)) - RADIUS_FIVE_SECONDS), (int)(_centerY + _radiusFiveSeconds * Math.Sin(AngleToRadius(i)) - RADIUS_FIVE_SECONDS), (int)(2 * RADIUS_FIVE_SECONDS), (int)(RADIUS_FIVE_SECONDS * 2));
                if (_style == ClockStyle.SingleStyle)
                {
                    using (System.Drawing.SolidBrush _brush = new System.Drawing.SolidBrush(_ColorFiveSeconds))
                    {
                        g.FillEllipse(_brush, objRect);
                    }
                }
                else if (_style == ClockStyle.BlendStyle)
                {
                    DrawBlendCircle(ref g, _ColorFiveSeconds, objRect);
                }
            }
        }
        /// <summary>
        /// Draws one dot per second from 0 up to and including the current second, 6° apart, with
        /// −90° putting second 0 at 12 o'clock. At 15 seconds the loop runs i = 0 to 90, drawing 16
        /// dots with the last at 3 o'clock.
        /// </summary>
        void DrawTime(System.Drawing.Graphics g)
        {
            int intSecond = _datetime.TimeOfDay.Seconds;
            Rectangle objRect;
            double objRadius;
            for (int i = 0, max = intSecond * 6; i <= max; i += 6)
            {
                objRadius = AngleToRadius(i - 90);
                objRect = new Rectangle((int)(_centerX + _radiusSeconds * Math.Cos(objRadius) - RADIUS_SECONDS * (3.0 / 4.0)), (int)(_centerY + _radiusSeconds * Math.Sin(objRadius) - RADIUS_SECONDS * (3.0 / 4.0)), (int)(RADIUS_SECONDS * (3.0 / 2.0)), (int)(RADIUS_SECONDS * ((3.0 / 2.0))));
                if (_style == ClockStyle.SingleStyle)
                {
                    using (System.Drawing.SolidBrush _brush = new System.Drawing.SolidBrush(_ColorSeconds))
                    {
                        g.FillEllipse(_brush, objRect);
                    }
                }
                else if (_style == ClockStyle.BlendStyle)
                {
                    DrawBlendCircle(ref g, _ColorSeconds, objRect);
                }
            }
        }
        /// <summary>
        /// Date and AM/PM both use the date font and color, so the AM/PM line only appears when a
        /// date font exists.
        /// </summary>
        void DrawTextTime(System.Drawing.Graphics g)
        {
            if (_fontTextTime != null)
            {
                using (System.Drawing.SolidBrush _brush = new System.Drawing.SolidBrush(_colorTextTime))
                {
                    string text = _datetime.ToString(longTimePattern);
                    g.DrawString(text, _fontTextTime, _brush, _rectTime, sf);
                }
            }
            if (_fontTextDate != null)
            {
                using (System.Drawing.SolidBrush _brush = new System.Drawing.SolidBrush(_colorTextDate))
                {
                    string text = _datetime.ToString(shortDatePattern);
                    g.DrawString(text, _fontTextDate, _brush, _rectDate, sf);
                }
                if (ampmVisible){
                    using (System.Drawing.SolidBrush _brush = new System.Drawing.SolidBrush(_colorTextDate))
                    {
                        // InvariantCulture makes "tt" produce AM or PM whatever the current
                        // culture is, while the time and date patterns above follow the current
                        // culture.
                        string text = _datetime.ToString("tt" , System.Globalization.CultureInfo.InvariantCulture);
                        g.DrawString(text, _fontTextDate, _brush, _rectAMPM, sf);
                    }
                    
                }
                

            }
        }
        /// <summary>
        /// Centered horizontally on the clock and vertically on the middle of the image box, at the
        /// fitted size from ResizeImage.
        /// </summary>
        void DrawImage(System.Drawing.Graphics g)
        {
            if (!_ImageVisible) return;
            if (_image == null) return;
            g.DrawImage(_image, new System.Drawing.RectangleF(System.Convert.ToSingle(_centerX - _imageSize.Width / 2d), System.Convert.ToSingle(_rectImage.Y + _rectImage.Height / 2d - _imageSize.Height / 2d), (float)(_imageSize.Width), (float)(_imageSize.Height)));
        }
        /// <summary>
        /// Degrees to radians: 180 gives π.
        /// </summary>
        double AngleToRadius(double angle)
        {
            return angle * 2 * Math.PI / 360;
       }
        #endregion
        //#Private Variables
        private ClockStyle _style = ClockStyle.SingleStyle;
        private bool _ImageVisible = true;
        private Color _colorTextTime = Color.White;
        private Color _colorTextDate = Color.White;
        private Color _ColorSeconds = Color.Yellow;
        private Color _ColorFiveSeconds = Color.White; 
        /// <summary>
        /// Defaults give a white-on-yellow 24-hour clock with no AM/PM line; _Font stays null until
        /// assigned, and until then no text is drawn.
        /// </summary>
        private DateTime _datetime = DateTime.Now;
        private string longTimePattern = "HH:mm:ss";
        private string shortDatePattern = "MM/dd/yyyy"; 
        private Font _Font;
    }
}

/*
 * Holds the layout, selection and playback state of one box in an editor, and paints its caption
 * and progress strip. AutoGet copies the control's live size and location into CurrentSize and
 * CurrentLocation. AutoSet writes them back and recomputes Center from them. GetPositionX and
 * GetPositionY then use Center, the current Size and either an explicit anchor or the dragged
 * Corner to find the new left or top edge for a new width or height. DrawDescription and
 * DrawTimeline paint onto a Graphics the caller supplies, at rectangles in the parent's
 * coordinates or given by the caller.
 */
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    public class EditorPictureBox : PictureBox
    {
        #region Proprieta' pubbliche

        /// <summary>
        /// Names the side held fixed when resizing. Auto means the held side is worked out from
        /// Corner instead.
        /// </summary>
        public ContentAlignments DockAnchor { get; set; }
        public bool KeepAspectRatio { get; set; }

        /// <summary>
        /// Midpoint of the box in parent coordinates, recomputed in this class only by AutoSet. The
        /// centring branches of GetPositionX and GetPositionY read it, so it must be refreshed
        /// after a move or resize.
        /// </summary>
        public Point Center { get; set; }
        public string Description { get; set; }
        public Point Offset { get; set; }
        public Point CurrentLocation { get; set; }
        public Size CurrentSize { get; set; }
        /// <summary>
        /// Corner or edge being dragged. In Auto mode the positioning methods keep the opposite
        /// side fixed, and MiddleCenter keeps the box centred on both axes.
        /// </summary>
        public ContentAlignment Corner { get; set; }
        /// <summary>
        /// The setter returns early on an unchanged value, so Corner is reset to MiddleCenter only
        /// when the box actually becomes inactive.
        /// </summary>
        public bool IsActive { get { return isActive; } set { if (isActive == value) return; isActive = value; if (!isActive) Corner = ContentAlignment.MiddleCenter; } }
        public object Box { get; set; }
        /// <summary>
        /// Turning the flag on resets Corner to MiddleCenter. Turning it off leaves Corner as it
        /// is.
        /// </summary>
        public bool IsMask { get { return isMask; } set { if (isMask == value) return; isMask = value; if (isMask) Corner = ContentAlignment.MiddleCenter; } }
        /// <summary>
        /// Same rule as IsMask: only a change to true resets Corner to MiddleCenter.
        /// </summary>
        public bool IsFixed { get { return isFixed; } set { if (isFixed == value) return; isFixed = value; if (isFixed) Corner = ContentAlignment.MiddleCenter; } }

        public EditorBoxStatus Status { get; set; }
        /// <summary>
        /// Fraction read by DrawTimeline. Timeline 0 draws nothing, and at 1 the bar has no width.
        /// </summary>
        public double Timeline { get; set; }
        /// <summary>
        /// Fraction read by DrawTimeline. Any positive value takes precedence over Timeline and
        /// draws a moving gap instead of a bar.
        /// </summary>
        public double Waiting { get; set; }
        public RectangleF Crop { get; set; }

        #endregion

        #region Proprieta' private

        private bool isMask = false;
        private bool isFixed = false;
        private bool isActive = true;

        #endregion

        #region Metodi pubblici

        public EditorPictureBox()
        {
            Offset = new Point(0, 0);
            Crop = new RectangleF(0, 0, 0, 0);

            DockAnchor = ContentAlignments.Auto;
            Corner = ContentAlignment.MiddleCenter;

            // These three values equal the field initializers, so each setter returns at once and
            // Corner stays MiddleCenter from the line above.
            IsActive = true;
            IsFixed = false;
            IsMask = false;

            Status = EditorBoxStatus.None;
        }

        /// <summary>
        /// Applies the stored size before the location, then derives Center. With location (100,
        /// 40) and size (50, 30), Center becomes (125, 55).
        /// </summary>
        public void AutoSet()
        {
            this.Size = CurrentSize;
            this.Location = CurrentLocation;

            Center = new Point(this.Location.X + this.Size.Width / 2, this.Location.Y + this.Size.Height / 2);
        }

        /// <summary>
        /// Inverse of AutoSet: it snapshots the live bounds so they can be reapplied later. Center
        /// is not touched.
        /// </summary>
        public void AutoGet()
        {
            CurrentSize = this.Size;
            CurrentLocation = this.Location;
        }

        #endregion

        #region Metodi protetti

        /// <summary>
        /// Returns the new left edge for a width of iValue. It reads this.Size.Width as the old
        /// width, so call it before the width changes. An explicit anchor names the side held
        /// fixed; with Auto, Corner names the side being dragged. Example with left 100, width 50
        /// and new width 80: holding the right edge gives 100 + (50 - 80) = 70, keeping the right
        /// edge at 150. Centring with Center.X 125 gives 125 - 40 = 85. An anchor matching no
        /// branch returns iOldX.
        /// </summary>
        public virtual int GetPositionX(int iOldX, int iValue, ContentAlignments anchor)
        {
            int iX = iOldX;

            if (anchor == ContentAlignments.Auto)
            {
                if (this.Corner == ContentAlignment.BottomRight || this.Corner == ContentAlignment.MiddleRight || this.Corner == ContentAlignment.TopRight)
                    iX = iOldX;
                else if (this.Corner == ContentAlignment.BottomCenter || this.Corner == ContentAlignment.MiddleCenter || this.Corner == ContentAlignment.TopCenter)
                    iX = Center.X - (int)(iValue / 2.0);
                else if (this.Corner == ContentAlignment.BottomLeft || this.Corner == ContentAlignment.MiddleLeft || this.Corner == ContentAlignment.TopLeft)
                    iX = iOldX + (this.Size.Width - iValue);
            }
            else
            {
                if (anchor == ContentAlignments.TopRight || anchor == ContentAlignments.MiddleRight || anchor == ContentAlignments.BottomRight)
                    iX = iOldX + (this.Size.Width - iValue);
                else if (anchor == ContentAlignments.MiddleCenter || anchor == ContentAlignments.TopCenter || anchor == ContentAlignments.BottomCenter)
                    iX = Center.X - (int)(iValue / 2.0);
                else if (anchor == ContentAlignments.TopLeft || anchor == ContentAlignments.MiddleLeft || anchor == ContentAlignments.BottomLeft)
                    iX = iOldX;
            }

            return iX;
        }

        /// <summary>
        /// Vertical twin of GetPositionX. Middle corners or anchors centre on Center.Y. A Bottom
        /// corner or Top anchor keeps iOldY. A Top corner or Bottom anchor keeps the bottom edge
        /// via iOldY + (Height - iValue). Odd heights lose half a pixel through the int cast: 81 /
        /// 2.0 = 40.5 becomes 40.
        /// </summary>
        public virtual int GetPositionY(int iOldY, int iValue, ContentAlignments anchor)
        {
            int iY = iOldY;

            if (anchor == ContentAlignments.Auto)
            {
                if (this.Corner == ContentAlignment.MiddleRight || this.Corner == ContentAlignment.MiddleCenter || this.Corner == ContentAlignment.MiddleLeft)
                    iY = Center.Y - (int)(iValue / 2.0);
                else if (this.Corner == ContentAlignment.BottomRight || this.Corner == ContentAlignment.BottomCenter || this.Corner == ContentAlignment.BottomLeft)
                    iY = iOldY;
                else if (this.Corner == ContentAlignment.TopLeft || this.Corner == ContentAlignment.TopCenter || this.Corner == ContentAlignment.TopRight)
                    iY = iOldY + (this.Size.Height - iValue);
            }
            else
            {
                if (anchor == ContentAlignments.MiddleLeft || anchor == ContentAlignments.MiddleCenter || anchor == ContentAlignments.MiddleRight)
                    iY = Center.Y - (int)(iValue / 2.0);
                else if (anchor == ContentAlignments.TopLeft || anchor == ContentAlignments.TopCenter || anchor == ContentAlignments.TopRight)
                    iY = iOldY;
                else if (anchor == ContentAlignments.BottomRight || anchor == ContentAlignments.BottomCenter || anchor == ContentAlignments.BottomLeft)
                    iY = iOldY + (this.Size.Height - iValue);
            }

            return iY;
        }

        #endregion

        #region Drawing functions

        /// <summary>
        /// Metodo per il Disegno della descrizione
        /// </summary>
        /// <param name="g">Grafica su cui disegnare</param>
        public virtual void DrawDescription(Graphics g)
        {
            if (g == null) return;
            if (string.IsNullOrEmpty(Description)) return;

            // Uses Location rather than (0, 0), so the 18-pixel strip lands on the box's top edge
            // only when g draws in the parent's coordinates.
            Rectangle rectArea = new Rectangle(this.Location.X, this.Location.Y, this.Width, 18);
            DrawDescription(g, rectArea);
        }

        public virtual void DrawDescription(Graphics g, Rectangle rectArea)
        {
            if (g == null) return;
            if (string.IsNullOrEmpty(Description)) return;
            if (rectArea.IsEmpty) return;

            // The font comes from the Krypton global palette's command-button text, so the caption
            // follows the active theme.
            Font fBoard = KryptonManager.CurrentGlobalPalette.GetContentShortTextFont(PaletteContentStyle.ButtonCommand, PaletteState.Normal);

            // Alpha 125 of 255 darkens whatever lies under the strip by about half, so the white
            // text stays readable.
            using (SolidBrush bBlack = new SolidBrush(Color.FromArgb(125, Color.Black)))
            {
                g.FillRectangle(bBlack, rectArea);
            }

            using (StringFormat sfFormat = new StringFormat())
            {
                sfFormat.Alignment = StringAlignment.Center;
                sfFormat.LineAlignment = StringAlignment.Center;

                using (SolidBrush bWhite = new SolidBrush(Color.White))
                {
                    g.DrawString(Description, fBoard, bWhite, rectArea, sfFormat);
                }
            }

            fBoard = null;
        }

        /// <summary>
        /// Draws at most one of two strips: a positive Waiting wins over Timeline. Nothing is drawn
        /// when Waiting is not positive and Timeline is 0.
        /// </summary>
        public virtual void DrawTimeline(Graphics g, Rectangle rectArea, Color cTimeline)
        {
            if (g == null) return;

            if (this.Waiting > 0)
            {
                // double.MaxValue is finite, so it is checked apart from IsInfinity.
                if (this.Waiting == double.MaxValue) return;
                if (double.IsInfinity(Waiting)) return;
                if (double.IsNaN(Waiting)) return;
                if (rectArea.IsEmpty) return;

                using (SolidBrush bBlack = new SolidBrush(Color.FromArgb(125, Color.Black)))
                {
                    g.FillRectangle(bBlack, rectArea);
                }

                using (Region myRegion = new Region(rectArea))
                {
                    // The 5-pixel gap cut out of the coloured fill starts at Width - Waiting *
                    // Width - 2 from the left. With Width 200 and Waiting 0.25 it spans X+148 to
                    // X+153, and it moves left as Waiting grows toward 1.
                    Rectangle rectCursor = new Rectangle(rectArea.X + (int)(rectArea.Width - (Waiting * rectArea.Width) - 2), rectArea.Y, 5, rectArea.Height);

                    using (GraphicsPath gp = new GraphicsPath())
                    {
                        gp.AddRectangle(rectCursor);
                        myRegion.Exclude(gp);

                        using (SolidBrush b = new SolidBrush(cTimeline))
                        {
                            g.FillRegion(b, myRegion);
                        }
                    }
                }
            }
            else if (this.Timeline != 0)
            {
                if (this.Timeline == double.MinValue) return;
                if (this.Timeline == double.MaxValue) return;
                if (double.IsInfinity(Timeline)) return;
                if (double.IsNaN(Timeline)) return;
                if (rectArea.IsEmpty) return;

                using (SolidBrush bBlack = new SolidBrush(Color.FromArgb(125, Color.Black)))
                {
                    g.FillRectangle(bBlack, rectArea);
                }

                using (SolidBrush b = new SolidBrush(cTimeline))
                {
                    // The bar shrinks as Timeline grows: with Width 200 and Timeline 0.25 it is
                    // 150 pixels wide, and at 1 it has no width.
                    Rectangle rect = new Rectangle(rectArea.X, rectArea.Y, (int)(rectArea.Width - (Timeline * rectArea.Width)), rectArea.Height);
                    g.FillRectangle(b, rect);
                }
            }
        }

        #endregion
    }
}

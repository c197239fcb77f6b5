/*
 * Draws the header strip of a collapsible widget: a title, an optional subtitle and two expander
 * buttons. Button clicks are raised again as OnExpanderClick, with Up or Down telling which button
 * was pressed, and a double-click on the panel or the title raises OnDoubleClick. Call SetParent
 * before Init, because Init hooks mouse handlers that drag whichever control mParent holds at that
 * moment. Each drag is clamped to mMoveBounds. Position chooses which border sides are drawn, and
 * GetMinWidth measures the text to estimate the width the header needs.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.Controls.PolyWidget
{
    internal partial class PWHeader : UserControl
    {

        #region [ FIELDS ]

        #region [ PRIVATE ]

        /// <summary>
        /// Control that drags move. The handlers take its value when Init runs, so a later
        /// SetParent does not change what they move.
        /// </summary>
        private Control mParent;
        private PWEnums.HorizontalPosition mPosition;
        /// <summary>
        /// Limits for dragging. A zero Height turns off the right and bottom clamps, but Left and
        /// Top are always applied, so the default empty rectangle keeps the container at or above
        /// zero on both axes.
        /// </summary>
        private Rectangle mMoveBounds;

        #endregion

        #endregion


        #region [ EVENTS ]

        /// <summary>
        /// Raised with Up from the upper button and Down from the lower one.
        /// </summary>
        public event Delegates.OnExpanderClickHandler OnExpanderClick;
        public event EventHandler OnDoubleClick;


        #endregion


        #region [ PROPERTIES ]

        #region [ PUBLIC ]

        /// <summary>
        /// Setting it redraws the header borders right away through SetPosition.
        /// </summary>
        public PWEnums.HorizontalPosition Position
        {
            get { return mPosition; }
            set
            {
                mPosition = value;
                SetPosition(mPosition);
            }
        }

        public string HeaderText
        {
            get { return lblMain.Text; }
            set { lblMain.Text = value; }
        }

        /// <summary>
        /// The button is hidden whenever its text is null or empty, so clearing the text removes
        /// that expander.
        /// </summary>
        public string UpperText
        {
            get { return btnUpper.Text; }
            set 
            { 
                btnUpper.Text = value;
                btnUpper.Visible = !string.IsNullOrEmpty(btnUpper.Text);
            }
        }

        public string LowerText
        {
            get { return btnLower.Text; }
            set
            {
                btnLower.Text = value;
                btnLower.Visible = !string.IsNullOrEmpty(btnLower.Text);
            }
        }

        public string SubHeaderText
        {
            get { return lblSubHeader.Text; }
            set { lblSubHeader.Text = value; }
        }

        #endregion

        #endregion


        #region [ CONSTRUCTOR ]
        public PWHeader()
        {
            InitializeComponent();
            // Replaces the panel's designer colour with the header background so the panel blends
            // into the header.
            pnlMain.BackColor = pnlHeader.StateCommon.Back.Color1;
            // Clears the designer placeholder so no subtitle shows until SubHeaderText is set.
            lblSubHeader.Text = "";
            SetStyle(this.btnUpper);
            SetStyle(this.btnLower);
        }
        #endregion


        #region [ PUBLIC ]

        public void Init()
        {
            // With no parent set, dragging moves the header itself.
            if (mParent == null) mParent = this;
            SetMovable(this.lblMain, mParent, PWEnums.MovementDirection.Any);
            SetMovable(this.pnlMain, mParent, PWEnums.MovementDirection.Any);
        }

        public void SetParent(Control container)
        {
            mParent = container;
        }


        #endregion


        #region [ INTERNAL ]

        /// <summary>
        /// When value is true the button shows the arrow that matches its side (up for Up, down for
        /// Down), and when false the opposite arrow. Any other position is ignored.
        /// </summary>
        internal void SetCollapsedIcon(PWEnums.VerticalPosition position, bool value)
        {
            switch (position)
            {
                case PWEnums.VerticalPosition.Up:
                    if (value)
                        btnUpper.StateCommon.Back.Image = TelneRel.Properties.Resources.SmallArrow_Up;
                    else
                        btnUpper.StateCommon.Back.Image = TelneRel.Properties.Resources.SmallArrow_Dn;
                    break;
                case PWEnums.VerticalPosition.Down:
                    if (value)
                        btnLower.StateCommon.Back.Image = TelneRel.Properties.Resources.SmallArrow_Dn;
                    else
                        btnLower.StateCommon.Back.Image = TelneRel.Properties.Resources.SmallArrow_Up;
                    break;
                default:
                    break;
            }
        }

        internal void SetMoveBounds(Rectangle moveBounds)
        {
            mMoveBounds = moveBounds;
        }

        /// <summary>
        /// Only zero has an effect, and it removes every border. A later Position assignment draws
        /// borders again.
        /// </summary>
        internal void SetProjection(int projection)
        {
            if (projection == 0) pnlHeader.StateCommon.Border.DrawBorders = ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.None;
        }

        #endregion


        #region [ PRIVATE ]

        /// <summary>
        /// Sets both StateCommon and OverrideDefault so the button keeps the header colour in its
        /// default state too.
        /// </summary>
        private void SetStyle(ComponentFactory.Krypton.Toolkit.KryptonButton button)
        {
            button.StateCommon.Back.Color1 = pnlHeader.StateCommon.Back.Color1;
            button.StateCommon.Back.Color2 = pnlHeader.StateCommon.Back.Color2;
            button.OverrideDefault.Back.Color1 = pnlHeader.StateCommon.Back.Color1;
            button.OverrideDefault.Back.Color2 = pnlHeader.StateCommon.Back.Color2;
        }

        /// <summary>
        /// dragging and dragPoint are locals captured by the three lambdas, so each control keeps
        /// its own drag state. Mouse capture keeps move events arriving after the cursor leaves the
        /// control. Calling this twice on one control attaches a second set of handlers.
        /// </summary>
        private void SetMovable(Control control, Control container, PWEnums.MovementDirection direction)
        {
            Boolean dragging = false;
            Point dragPoint = Point.Empty;

            control.MouseDown += (sender, e) =>
                        {
                            dragging = true;
                            dragPoint = new Point(e.X, e.Y);
                            control.Capture = true;
                        };

            control.MouseUp += (sender, e) =>
                        {
                            dragging = false;
                            control.Capture = false;
                        };

            control.MouseMove += (sender, e) =>
                        {
                            if (dragging)
                            {
                                // Vertical skips the horizontal step and Horizontal skips the
                                // vertical one, so Any moves on both axes.
                                if (direction != PWEnums.MovementDirection.Vertical) CheckBoundsH(container, dragPoint, e);
                                if (direction != PWEnums.MovementDirection.Horizontal) CheckBoundsV(container, dragPoint, e);
                            }
                        };
        }

        private void CheckBoundsH(Control container, Point dragPoint, MouseEventArgs e)
        {
            // e.X is relative to the dragged control, so the container shifts by e.X minus the
            // grab offset. For example, Left 100, grabbed at X 20, mouse now at 35 gives x = 115.
            // With bounds Width 500 and container Width 400, right becomes 515, which is over 500,
            // so x is set to 100.
            int x = e.X + container.Left - dragPoint.X;
            int right = e.X + container.Right - dragPoint.X;

            // se used bounds, controlla il lato destro
            if (mMoveBounds.Height != 0 && right > mMoveBounds.Width)
                x = mMoveBounds.Width - container.Width;

            // controlla il lato sinistro
            if (x < mMoveBounds.Left) x = mMoveBounds.Left;
            // The left clamp runs after the right one, so the left edge wins when the container is
            // wider than the bounds.
            container.Left = x;
        }

        /// <summary>
        /// Same calculation on the vertical axis, with mMoveBounds.Height as the bottom limit.
        /// </summary>
        private void CheckBoundsV(Control container, Point dragPoint, MouseEventArgs e)
        {
            int y = e.Y + container.Top - dragPoint.Y;
            int bottom = e.Y + container.Bottom - dragPoint.Y;

            // se used bounds, controlla il lato inferiore
            if (mMoveBounds.Height != 0 && bottom > mMoveBounds.Height)
                y = mMoveBounds.Height - container.Height;

            // controlla il lato superiore
            if (y < mMoveBounds.Top) y = mMoveBounds.Top;
            container.Top = y;
        }

        /// <summary>
        /// Left leaves out the right border, Right leaves out the left border, and Center draws all
        /// four sides. Values not listed keep the current borders.
        /// </summary>
        private void SetPosition(PWEnums.HorizontalPosition position)
        {
            switch (position)
            {
                case PWEnums.HorizontalPosition.Left:
                    pnlHeader.StateCommon.Border.DrawBorders = ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Left | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Bottom | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Top;
                    break;
                case PWEnums.HorizontalPosition.Center:
                    pnlHeader.StateCommon.Border.DrawBorders = ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Left | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Right | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Bottom | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Top;
                    break;
                case PWEnums.HorizontalPosition.Right:
                    pnlHeader.StateCommon.Border.DrawBorders = ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Right | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Bottom | ComponentFactory.Krypton.Toolkit.PaletteDrawBorders.Top;
                    break;
                default:
                    break;
            }
        }

        private void btnUpper_Click(object sender, EventArgs e)
        {
            if (OnExpanderClick != null) OnExpanderClick(sender, e, PWEnums.VerticalPosition.Up);
        }

        private void btnLower_Click(object sender, EventArgs e)
        {
            if (OnExpanderClick != null) OnExpanderClick(sender, e, PWEnums.VerticalPosition.Down);
        }

        private void pnlMain_DoubleClick(object sender, EventArgs e)
        {
            if (OnDoubleClick != null) OnDoubleClick(sender, e);
        }

        #endregion

        /// <summary>
        /// Forwards to the panel handler, so double-clicking the title behaves like double-clicking
        /// the panel.
        /// </summary>
        private void lblMain_DoubleClick(object sender, EventArgs e)
        {
            this.pnlMain_DoubleClick(sender, e);
        }


        /// <summary>
        /// Adds four times the panel's left margin, the label's offset, the title text width in its
        /// 22-point font and the wider of the two button texts. With pnlMain.Left 9 and
        /// lblMain.Left 3 the fixed part is 39. The buttons' padding and their fixed 118-pixel
        /// width are not included.
        /// </summary>
        internal int GetMinWidth()
        {
            int width = 0;
            width += pnlMain.Left * 4;
            width += lblMain.Left;
            width += TextRenderer.MeasureText(lblMain.Text, lblMain.StateCommon.ShortText.Font).Width;
            width += Math.Max(
                TextRenderer.MeasureText(btnUpper.Text, btnUpper.StateCommon.Content.ShortText.Font).Width, 
                TextRenderer.MeasureText(btnLower.Text, btnLower.StateCommon.Content.ShortText.Font).Width
                );
            return width;
        }
    }
}

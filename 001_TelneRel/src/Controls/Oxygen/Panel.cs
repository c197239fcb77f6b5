/*
 * A container that keeps its child controls' colors in step with its own and turns horizontal
 * drags into scroll notifications. Setting BackColor or AlternativeColor, or adding a child,
 * pushes the colors to children through the IBackColor, IAlternativeColor and IParentColor
 * interfaces. Left-button mouse input and the base class's touch events feed the same three cursor
 * methods, which share scrollPosition as the drag start point. A companion designer hides sizing,
 * font and text properties from the property grid.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;

namespace TelneRel.Controls.Oxygen
{
    [Serializable]
    [Designer(typeof(PanelDesigner))]
    [ToolboxBitmap(typeof(System.Windows.Forms.Panel))]
    [DefaultProperty("Name")]
    public class Panel : TouchControl, IAlternativeColor, IBackColor
    {
        /// <summary>
        /// Hidden from the designer; the base class's behavior is unchanged.
        /// </summary>
        [Browsable(false)]
        public override Font Font
        {
            get
            {
                return base.Font;
            }
            set
            {
                base.Font = value;
            }
        }


        /// <summary>
        /// Every assignment, even of the same color, pushes the color to children and repaints
        /// them.
        /// </summary>
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                base.BackColor = value;
                RefreshControls();
            }
        }
        /// <summary>
        /// Passed on to children implementing IAlternativeColor whenever it is set.
        /// </summary>
        private Color altColor = Color.Black;
        public Color AlternativeColor
        {
            get
            {
                return altColor;
            }
            set
            {
                altColor = value;
                RefreshControls();
            }
        }

        /// <summary>
        /// new hides the base member from the designer while keeping its behavior.
        /// </summary>
        [Browsable(false)]
        public new AutoScaleMode AutoScaleMode
        {
            get
            {
                return base.AutoScaleMode;
            }
            set
            {
                base.AutoScaleMode = value;
            }
        }

        [Browsable(false)]
        public SizeF AutoScaleDimensions
        {
            get
            {
                return base.AutoScaleDimensions;
            }
            set
            {
                base.AutoScaleDimensions = value;
            }
        }


        /// <summary>
        /// Drag start point. Point.Empty means no drag, so a press exactly at (0,0) is also treated
        /// as no drag.
        /// </summary>
        private Point scrollPosition = Point.Empty;


        public Panel()
            : base()
        {

            DoubleBuffered = true;
            AutoScaleMode = AutoScaleMode.None;
            TabStop = false;
            BackColor = Color.Black;
            altColor = Color.Black;

            // Touch events from the base class follow the same paths as the left mouse button.
            this.TouchDown += new EventHandler<WMTouchEventArgs>(OnTouchDownHandler);
            this.TouchUp += new EventHandler<WMTouchEventArgs>(OnTouchUpHandler);
            this.TouchMove += new EventHandler<WMTouchEventArgs>(OnTouchMoveHandler);
        }

        protected void OnTouchDownHandler(object sender, WMTouchEventArgs e)
        {
            if (e == null)
                return;

            PanelCursorDown(new Point(e.LocationX, e.LocationY));
        }

        protected void OnTouchUpHandler(object sender, WMTouchEventArgs e)
        {
            if (e == null)
                return;

            // Release clears the drag start and repaints.
            PanelCursorUp(Point.Empty);
        }

        protected void OnTouchMoveHandler(object sender, WMTouchEventArgs e)
        {
            if (e == null)
                return;

            PanelCursorMove(new Point(e.LocationX, e.LocationY));
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);

            if (e.Button != MouseButtons.Left)
                return;

            PanelCursorDown(e.Location);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);

            if (e.Button != MouseButtons.Left)
                return;

            PanelCursorUp(Point.Empty);
        }
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);

            // Moves count only while the left button is held.
            if (e.Button != MouseButtons.Left)
                return;

            PanelCursorMove(e.Location);
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            // A new child takes the panel's colors immediately.
            if (e == null || e.Control == null)
                return;
            RefreshControl(e.Control);
        }

        protected override void Dispose(bool disposing)
        {
            // New delegate instances still remove the handlers, because delegates compare equal by
            // target and method.
            this.TouchDown -= new EventHandler<WMTouchEventArgs>(OnTouchDownHandler);
            this.TouchUp -= new EventHandler<WMTouchEventArgs>(OnTouchUpHandler);
            this.TouchMove -= new EventHandler<WMTouchEventArgs>(OnTouchMoveHandler);

            base.Dispose(disposing);
        }

        private void PanelCursorDown(Point pt)
        {
            scrollPosition = pt;
        }

        private void PanelCursorUp(Point pt)
        {
            scrollPosition = pt;
            Invalidate();
        }

        private void PanelCursorMove(Point pt)
        {
            if (scrollPosition.IsEmpty)
                return;

            int X = pt.X;
            int OX = scrollPosition.X;

            // Horizontal movement of 4 pixels or less from the start is ignored; vertical movement
            // is never used.
            if (Math.Abs(X - OX) <= 4)
                return;

            // Distance is measured from the press point, which does not change while moving, so
            // the value grows as the drag goes on. Dragging left from x 100 to 80 gives 20, a
            // LargeIncrement; dragging to 95 gives 5, a SmallIncrement.
            int value = OX - X;
            ScrollEventType type = value > 0 ? value > 10 ? ScrollEventType.LargeIncrement : ScrollEventType.SmallIncrement : value < -10 ? ScrollEventType.LargeDecrement : ScrollEventType.SmallDecrement;

            // Only the scroll notification is raised; this method does not move the panel or its
            // children.
            base.OnScroll(new ScrollEventArgs(type, value));
        }

        private void RefreshControls()
        {
            for (int i = 0; i < this.Controls.Count; i++)
            {
                Control c = this.Controls[i];
                if (c == null)
                    continue;
                RefreshControl(c);
                c = null;
            }
        }

        private void RefreshControl(Control c)
        {
            if (c == null)
                return;
            // Each interface is checked separately, so a child can receive any combination.
            // IParentColor receives the panel's BackColor, so the child's corners match the panel.
            if (typeof(IBackColor).IsAssignableFrom(c.GetType()))
                ((IBackColor)c).BackColor = this.BackColor;
            if (typeof(IAlternativeColor).IsAssignableFrom(c.GetType()))
                ((IAlternativeColor)c).AlternativeColor = this.AlternativeColor;
            if (typeof(IParentColor).IsAssignableFrom(c.GetType()))
                ((IParentColor)c).ParentColor = this.BackColor;
            c.Invalidate();
        }

    }

    /// <summary>
    /// Removes the sizing, scaling, validation, font, border, spacing and text entries from the
    /// designer property grid for Panel.
    /// </summary>
    public class PanelDesigner : ParentControlDesigner
    {

        protected override void PostFilterProperties(System.Collections.IDictionary properties)
        {
            base.PostFilterProperties(properties);

            properties.Remove("AutoSize");
            properties.Remove("AutoScaleDimensions");
            properties.Remove("AutoScaleMode");
            properties.Remove("AutoSizeMode");
            properties.Remove("AutoValidate");
            properties.Remove("Font");
            properties.Remove("BorderStyle");
            properties.Remove("Margin");
            properties.Remove("MinimumSize");
            properties.Remove("Padding");
            properties.Remove("Text");
            base.PreFilterProperties(properties);
        }
    }
}

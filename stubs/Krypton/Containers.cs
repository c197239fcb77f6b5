// Stands in for the Krypton toolkit: panels, group boxes, headers, header groups and the split container.
// Groups and header groups host their children in a docked Panel and draw their heading above it.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    public class KryptonPanel : Panel, ISupportInitialize
    {
        private PaletteBackStyle _backStyle = PaletteBackStyle.PanelClient;

        public PaletteBack StateCommon { get; } = new PaletteBack();
        public PaletteBack StateNormal { get; } = new PaletteBack();
        public PaletteBack StateDisabled { get; } = new PaletteBack();

        public KryptonPanel() { KryptonManager.GlobalPaletteChanged += GlobalPaletteChanged; }

        private void GlobalPaletteChanged(object sender, EventArgs e) { OnBackColorChanged(EventArgs.Empty); }

        protected override void Dispose(bool disposing)
        {
            KryptonManager.GlobalPaletteChanged -= GlobalPaletteChanged;
            base.Dispose(disposing);
        }

        public PaletteBackStyle PanelBackStyle
        {
            get { return _backStyle; }
            set { _backStyle = value; Invalidate(); }
        }

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>The global palette's colour for the panel's style, where it sets one.</summary>
        public override Color BackColor
        {
            get { Color style = KryptonPalette.GlobalStyleBack(_backStyle); return style.IsEmpty ? base.BackColor : style; }
            set { base.BackColor = value; }
        }

        protected virtual void OnPaletteChanged(EventArgs e) { Invalidate(); }

        protected override void OnPaintBackground(PaintEventArgs e)
        {
            Color back = StateCommon.Color1.IsEmpty ? BackColor : StateCommon.Color1;
            using (Brush brush = new SolidBrush(back)) e.Graphics.FillRectangle(brush, ClientRectangle);
            if (StateCommon.Image != null) e.Graphics.DrawImage(StateCommon.Image, ClientRectangle);
        }
    }

    public class KryptonGroupPanel : KryptonPanel { }

    public class KryptonGroup : Control
    {
        public KryptonGroup()
        {
            Panel = new KryptonGroupPanel { Dock = DockStyle.Fill };
            Controls.Add(Panel);
        }

        public KryptonGroupPanel Panel { get; }
        public PaletteTriple StateCommon { get; } = new PaletteTriple();
    }

    public class KryptonGroupBox : Control, ISupportInitialize
    {
        public KryptonGroupBox()
        {
            Values = new HeaderValues(this, "Heading");
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
            Panel = new KryptonGroupPanel { Dock = DockStyle.Fill };
            Controls.Add(Panel);
        }

        public KryptonGroupPanel Panel { get; }
        public HeaderValues Values { get; }
        public PaletteTriple StateCommon { get; } = new PaletteTriple();

        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>The docked Panel fills what the frame and caption leave.</summary>
        public override Rectangle DisplayRectangle
        {
            get
            {
                int top = HeadingPainter.Height(this);
                return new Rectangle(4, top, Math.Max(0, Width - 8), Math.Max(0, Height - top - 4));
            }
        }

        /// <summary>A designer resumes layout without performing it: the Panel is laid out once shown.</summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            PerformLayout();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            int middle = Font.Height / 2 + 2;
            Rectangle frame = new Rectangle(1, middle, Width - 3, Height - middle - 2);
            ControlPaint.DrawBorder(e.Graphics, frame, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            string caption = Values.Heading ?? string.Empty;
            Size size = TextRenderer.MeasureText(caption, Font);
            Rectangle box = new Rectangle(8, 2, size.Width, size.Height);
            using (Brush back = new SolidBrush(BackColor)) e.Graphics.FillRectangle(back, box);
            TextRenderer.DrawText(e.Graphics, caption, Font, box, ForeColor);
        }
    }

    public class KryptonHeader : Control
    {
        public KryptonHeader()
        {
            Values = new HeaderValues(this, "Heading");
            SetStyle(ControlStyles.ResizeRedraw, true);
            Height = HeadingPainter.Height(this);
        }

        public HeaderStyle HeaderStyle { get; set; } = HeaderStyle.Primary;
        public HeaderValues Values { get; }
        public PaletteTriple StateCommon { get; } = new PaletteTriple();
        public PaletteTriple StateNormal { get; } = new PaletteTriple();

        protected override void OnPaint(PaintEventArgs e)
        {
            HeadingPainter.Paint(e.Graphics, ClientRectangle, Values, Font, HeaderStyle == HeaderStyle.Secondary);
        }
    }

    public class KryptonHeaderGroup : Control, ISupportInitialize
    {
        private bool _secondaryVisible = true;

        public KryptonHeaderGroup()
        {
            ValuesPrimary = new HeaderValues(this, "Heading");
            ValuesSecondary = new HeaderValues(this, "Description");
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.AllPaintingInWmPaint, true);
            Panel = new KryptonGroupPanel { Dock = DockStyle.Fill };
            Controls.Add(Panel);
            ButtonSpecs = new ButtonSpecCollection<ButtonSpecHeaderGroup>(this, () => new Rectangle(0, 2, Width - 2, Bar - 4));
        }

        public KryptonGroupPanel Panel { get; }
        public HeaderValues ValuesPrimary { get; }
        public HeaderValues ValuesSecondary { get; }
        public ButtonSpecCollection<ButtonSpecHeaderGroup> ButtonSpecs { get; }
        public HeaderStyle HeaderStylePrimary { get; set; } = HeaderStyle.Primary;
        public bool AllowButtonSpecToolTips { get; set; }
        public bool AutoCollapseArrow { get; set; } = true;
        public PaletteTriple StateCommon { get; } = new PaletteTriple();

        public bool HeaderVisibleSecondary
        {
            get { return _secondaryVisible; }
            set { _secondaryVisible = value; PerformLayout(); Invalidate(); }
        }

        public void BeginInit() { }
        public void EndInit() { }

        private int Bar { get { return HeadingPainter.Height(this); } }

        /// <summary>The docked Panel fills what the heading bars leave.</summary>
        public override Rectangle DisplayRectangle
        {
            get
            {
                int top = Bar, bottom = _secondaryVisible ? Bar : 1;
                return new Rectangle(1, top, Math.Max(0, Width - 2), Math.Max(0, Height - top - bottom));
            }
        }

        /// <summary>
        /// The Panel takes its size at once, even while layout is suspended, so that the children
        /// placed in it afterwards anchor to its real size.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);
            Panel.Bounds = DisplayRectangle;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            HeadingPainter.Paint(e.Graphics, new Rectangle(0, 0, Width, Bar), ValuesPrimary, Font, HeaderStylePrimary == HeaderStyle.Secondary);
            if (_secondaryVisible)
                HeadingPainter.Paint(e.Graphics, new Rectangle(0, Height - Bar, Width, Bar), ValuesSecondary, Font, true);
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }
    }

    public class KryptonSplitterPanel : KryptonPanel { }

    /// <summary>Two panels side by side (or one above the other) with a separator that the mouse moves.</summary>
    public class KryptonSplitContainer : ContainerControl, ISupportInitialize
    {
        private int _distance = 50;
        private Orientation _orientation = Orientation.Vertical;
        private bool _dragging;
        private const int SplitterWidth = 5;

        public KryptonSplitContainer()
        {
            Panel1 = new KryptonSplitterPanel();
            Panel2 = new KryptonSplitterPanel();
            Controls.Add(Panel1);
            Controls.Add(Panel2);
            Size = new Size(150, 100);
        }

        public KryptonSplitterPanel Panel1 { get; }
        public KryptonSplitterPanel Panel2 { get; }
        public SeparatorStyle SeparatorStyle { get; set; } = SeparatorStyle.LowProfile;
        public FixedPanel FixedPanel { get; set; } = FixedPanel.None;
        public bool IsSplitterFixed { get; set; }

        public Orientation Orientation
        {
            get { return _orientation; }
            set { _orientation = value; PerformLayout(); }
        }

        public int SplitterDistance
        {
            get { return _distance; }
            set { _distance = Math.Max(0, value); PerformLayout(); }
        }

        public void BeginInit() { }
        public void EndInit() { PerformLayout(); }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            Rectangle r = DisplayRectangle;
            if (_orientation == Orientation.Vertical)
            {
                int d = Math.Min(_distance, Math.Max(0, r.Width - SplitterWidth));
                Panel1.Bounds = new Rectangle(r.X, r.Y, d, r.Height);
                Panel2.Bounds = new Rectangle(r.X + d + SplitterWidth, r.Y, Math.Max(0, r.Width - d - SplitterWidth), r.Height);
            }
            else
            {
                int d = Math.Min(_distance, Math.Max(0, r.Height - SplitterWidth));
                Panel1.Bounds = new Rectangle(r.X, r.Y, r.Width, d);
                Panel2.Bounds = new Rectangle(r.X, r.Y + d + SplitterWidth, r.Width, Math.Max(0, r.Height - d - SplitterWidth));
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (IsSplitterFixed) return;
            Cursor = _orientation == Orientation.Vertical ? Cursors.VSplit : Cursors.HSplit;
            if (_dragging) SplitterDistance = _orientation == Orientation.Vertical ? e.X : e.Y;
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            _dragging = !IsSplitterFixed && e.Button == MouseButtons.Left;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            _dragging = false;
        }
    }
}

// Stands in for the Krypton toolkit: text, list, combo, grid, calendar and numeric controls on their Windows Forms bases.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    public class KryptonTextBox : TextBox
    {
        public KryptonTextBox() { ButtonSpecs = new ButtonSpecCollection<ButtonSpecAny>(this); }
        public ButtonSpecCollection<ButtonSpecAny> ButtonSpecs { get; }
        public PaletteTriple StateCommon { get; } = new PaletteTriple();
    }

    public class KryptonRichTextBox : RichTextBox
    {
        public PaletteTriple StateCommon { get; } = new PaletteTriple();
    }

    public class KryptonComboBox : ComboBox, ISupportInitialize
    {
        public KryptonComboBox() { ButtonSpecs = new ButtonSpecCollection<ButtonSpecAny>(this); }

        public ButtonSpecCollection<ButtonSpecAny> ButtonSpecs { get; }
        /// <summary>The inner combo box: the control itself.</summary>
        public ComboBox ComboBox { get { return this; } }
        public IPalette Palette { get; set; }
        public PaletteMode PaletteMode { get; set; } = PaletteMode.Global;
        public PaletteTriple StateCommon { get; } = new PaletteTriple();

        public void BeginInit() { }
        public void EndInit() { }

        protected virtual void OnGlobalPaletteChanged(object sender, EventArgs e) { Invalidate(); }
    }

    public class KryptonListBox : ListBox
    {
        /// <summary>The inner list box: the control itself.</summary>
        public ListBox ListBox { get { return this; } }
        public PaletteTriple StateCommon { get; } = new PaletteTriple();

        protected virtual void OnGlobalPaletteChanged(object sender, EventArgs e) { Invalidate(); }
    }

    public class KryptonCheckedListBox : CheckedListBox { }

    /// <summary>An item of a list or combo: shows its ShortText.</summary>
    public class KryptonListItem : Component
    {
        public KryptonListItem() : this(string.Empty) { }
        public KryptonListItem(string shortText) { ShortText = shortText; }

        public string ShortText { get; set; }
        public string LongText { get; set; } = string.Empty;
        public Image Image { get; set; }
        public object Tag { get; set; }

        public override string ToString() { return ShortText; }
    }

    public class KryptonNumericUpDown : NumericUpDown { }

    public class DataGridViewStyles
    {
        public DataGridViewStyle Style { get; set; } = DataGridViewStyle.List;
        public PaletteBackStyle StyleBackground { get; set; } = PaletteBackStyle.GridBackgroundList;
        public GridStyle StyleColumn { get; set; }
        public GridStyle StyleDataCells { get; set; }
        public GridStyle StyleRow { get; set; }
    }

    public class PaletteGridContent
    {
        public Color Color1 { get; set; } = Color.Empty;
        public Font Font { get; set; }
    }

    public class PaletteGridCell
    {
        public PaletteBack Back { get; } = new PaletteBack();
        public PaletteGridContent Content { get; } = new PaletteGridContent();
    }

    public class PaletteDataGridViewHeaders
    {
        public PaletteGridCell HeaderColumn { get; } = new PaletteGridCell();
        public PaletteGridCell HeaderRow { get; } = new PaletteGridCell();
    }

    public class KryptonDataGridView : DataGridView
    {
        public KryptonDataGridView() { BackgroundColor = SystemColors.Window; }
        public DataGridViewStyles GridStyles { get; } = new DataGridViewStyles();
        public PaletteDataGridViewHeaders StateCommon { get; } = new PaletteDataGridViewHeaders();
        public PaletteDataGridViewHeaders StateNormal { get; } = new PaletteDataGridViewHeaders();

        /// <summary>The header colours set in StateNormal take effect once the grid is shown.</summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            PaletteDataGridViewHeaders s = StateNormal;
            if (s.HeaderColumn.Back.Color1.IsEmpty && s.HeaderRow.Back.Color1.IsEmpty) return;
            EnableHeadersVisualStyles = false;
            if (!s.HeaderColumn.Back.Color1.IsEmpty) ColumnHeadersDefaultCellStyle.BackColor = s.HeaderColumn.Back.Color1;
            if (!s.HeaderColumn.Content.Color1.IsEmpty) ColumnHeadersDefaultCellStyle.ForeColor = s.HeaderColumn.Content.Color1;
            if (!s.HeaderRow.Back.Color1.IsEmpty) RowHeadersDefaultCellStyle.BackColor = s.HeaderRow.Back.Color1;
        }
    }

    public class PaletteMonthCalendarDay { public PaletteTriple Day { get; } = new PaletteTriple(); }

    public class KryptonMonthCalendar : MonthCalendar
    {
        public PaletteMonthCalendarDay OverrideBolded { get; } = new PaletteMonthCalendarDay();
    }
}

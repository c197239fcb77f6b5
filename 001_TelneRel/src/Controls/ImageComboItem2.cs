using System.Drawing;

namespace TelneRel.Controls
{
    /// <summary>An item of an ImageCombo2: its text, the index of its image in the combo's ImageList, its colour and whether it is shown in bold.</summary>
    public class ImageComboItem2
    {
        public string ItemText { get; set; } = string.Empty;
        public int ImageIndex { get; set; } = -1;
        /// <summary>Transparent draws the item in the combo's own colour.</summary>
        public Color ForeColor { get; set; } = Color.FromKnownColor(KnownColor.Transparent);
        public bool Indicate { get; set; }

        public override string ToString()
        {
            return ItemText;
        }
    }
}

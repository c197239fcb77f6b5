using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;

namespace TelneRel.Properties
{
    /// <summary>
    /// A colour gradient: its colours and where each one stands, from 0 (start) to 1 (end).
    /// </summary>
    public class ColorBlendItemsProperty
    {
        public ColorBlendItemsProperty(Color[] colors, float[] positions)
        {
            Colors = colors;
            Positions = positions;
        }

        public Color[] Colors { get; set; }
        public float[] Positions { get; set; }

        public ColorBlend GetColorBlend()
        {
            return new ColorBlend(Colors.Length) { Colors = (Color[])Colors.Clone(), Positions = (float[])Positions.Clone() };
        }
    }

    /// <summary>The property-grid editor of a ColorBlendItemsProperty: edited as its text, with no pop-up.</summary>
    public class BlendTypeEditor : UITypeEditor
    {
    }
}

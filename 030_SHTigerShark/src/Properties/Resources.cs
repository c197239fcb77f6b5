using System.Drawing;

namespace SHTigerShark.Properties
{
    /// <summary>
    /// The plugin's images. The first commit ships no image file, so each one is a small blank
    /// placeholder.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap Tshark_16x16 { get { return new Bitmap(16, 16); } }
    }
}

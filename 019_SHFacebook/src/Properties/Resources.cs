using System.Drawing;

namespace SHFacebook.Properties
{
    /// <summary>
    /// The plugin's images. The first commit ships no image file, so each one is a small blank
    /// placeholder.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap facebook { get { return new Bitmap(48, 48); } }
    }
}

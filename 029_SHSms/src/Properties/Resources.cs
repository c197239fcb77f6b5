using System.Drawing;

namespace SHSms.Properties
{
    /// <summary>
    /// The plugin's images. The first commit ships no image file, so each one is a small blank
    /// placeholder.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap sms { get { return new Bitmap(48, 48); } }
        internal static Bitmap refresh { get { return new Bitmap(16, 16); } }
    }
}

using System.Drawing;

namespace TelneRel.Properties
{
    /// <summary>
    /// The images and icons the library's screens show. The first commit ships no image file, so
    /// each one is a small blank placeholder of the size the screens expect.
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Blank(int width, int height)
        {
            return new Bitmap(width, height);
        }

        internal static Bitmap SmallArrow_Up { get { return Blank(8, 8); } }
        internal static Bitmap SmallArrow_Dn { get { return Blank(8, 8); } }
        internal static Bitmap about_logo { get { return Blank(128, 64); } }
        internal static Bitmap taltavio_logo { get { return Blank(128, 64); } }
        internal static Bitmap Splash { get { return Blank(400, 250); } }
        internal static Bitmap button_ok { get { return Blank(16, 16); } }
        internal static Bitmap button_cancel { get { return Blank(16, 16); } }
        internal static Bitmap clofolder { get { return Blank(16, 16); } }
        internal static Bitmap copy16 { get { return Blank(16, 16); } }
        internal static Bitmap email { get { return Blank(16, 16); } }
        internal static Bitmap eye { get { return Blank(16, 16); } }
        internal static Bitmap ledblue { get { return Blank(16, 16); } }
        internal static Bitmap ledgreen { get { return Blank(16, 16); } }
        internal static Bitmap ledgrey { get { return Blank(16, 16); } }
        internal static Bitmap ledred { get { return Blank(16, 16); } }
        internal static Bitmap ledviolet { get { return Blank(16, 16); } }
        internal static Bitmap ledyellow { get { return Blank(16, 16); } }
        internal static Bitmap notepad16x16 { get { return Blank(16, 16); } }
        internal static Bitmap view { get { return Blank(16, 16); } }

        internal static Icon previmg { get { return Icon.FromHandle(Blank(16, 16).GetHicon()); } }
    }
}

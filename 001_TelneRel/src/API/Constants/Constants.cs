/*
 * Raw flag values for COM structured storage open modes and shell file-info queries, typed uint so
 * they can be combined with bitwise OR.
 */
namespace TelneRel.API.Constants
{
    internal static class Constants
    {
        // Storage
        public const uint STGM_DELETEONRELEASE   = 0x04000000;
        public const uint STGM_SHARE_DENY_WRITE  = 0x00000020;
        public const uint STGM_SHARE_DENY_NONE   = 0x00000040;
        public const uint STGM_READ              = 0x00000000;

        // Shell Folder
        public const uint SHGFI_ICON             = 0x000000100;  // get icon
        /// <summary>
        /// Zero, so a large icon is the default unless SHGFI_SMALLICON is ORed in.
        /// </summary>
        public const uint SHGFI_LARGEICON        = 0x000000000;  // get large icon
        public const uint SHGFI_SMALLICON        = 0x000000001;  // get small icon
    }
}

namespace TelneRel.API.Consts
{
    /// <summary>Windows constants of layered windows and their blending.</summary>
    public static class LibConsts
    {
        public const byte AC_SRC_OVER = 0x00;
        public const byte AC_SRC_ALPHA = 0x01;
        public const int GWL_EXSTYLE = -20;
        public const int ULW_ALPHA = 0x00000002;
        public const int WS_EX_LAYERED = 0x00080000;
        public const int WS_EX_TRANSPARENT = 0x00000020;
    }
}

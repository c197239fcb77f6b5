using Microsoft.VisualBasic;

namespace TelneRel.VBLikeFunction
{
    /// <summary>
    /// The Visual Basic functions of the same names.
    /// </summary>
    public static class VBLikeFunction
    {
        public static bool IsNumeric(string s) { return Information.IsNumeric(s); }
        public static double Val(string s) { return Conversion.Val(s); }
        public static char Chr(int code) { return Strings.Chr(code); }
    }
}

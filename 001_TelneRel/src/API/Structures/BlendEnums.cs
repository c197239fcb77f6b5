namespace TelneRel.API.Structures
{
    /// <summary>Fields of BlendFunctionStruct, as Windows names their values.</summary>
    public enum BlendOperation : byte { AC_SRC_OVER = 0x00 }

    public enum BlendFlag : byte { AC_SRC_ZERO = 0x00 }

    public enum BlendAlpha : byte { AC_SRC_ALPHA = 0x01 }
}

namespace TelneRel.API.OS
{
    /// <summary>Flags of UpdateLayeredWindow.</summary>
    public enum UPDATE_FLAGS { ULW_ALPHA = 0x00000002 }

    /// <summary>Indexes of SetWindowLong.</summary>
    public enum WindowLongIndexFlags { GWL_EXSTYLE = -20 }
}

namespace TelneRel.Controls
{
    /// <summary>Where content sits in its area: one of nine places, or Auto to let the control decide.</summary>
    public enum ContentAlignments
    {
        Auto,
        TopLeft,
        TopCenter,
        TopRight,
        MiddleLeft,
        MiddleCenter,
        MiddleRight,
        BottomLeft,
        BottomCenter,
        BottomRight
    }
}

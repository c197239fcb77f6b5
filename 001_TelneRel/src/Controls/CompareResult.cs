namespace TelneRel.Controls
{
    /// <summary>
    /// Results for Regex.CompareString
    /// </summary>
    public enum CompareResult
    {
        /// <summary>
        /// Hidden is 0, so an unset CompareResult is Hidden.
        /// </summary>
        Hidden,
        Visible,
        VisibleAndSelected
    }
}

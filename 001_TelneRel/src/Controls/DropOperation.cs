namespace TelneRel.Controls
{
    /// <summary>
    /// Operation performed by a drag and drop.
    /// </summary>
    public enum DropOperation
    {
        /// <summary>
        /// Reorders the items.
        /// </summary>
        Reorder,

        /// <summary>
        /// Moves the items to this control.
        /// </summary>
        MoveToHere,

        /// <summary>
        /// Copies the items to this control.
        /// </summary>
        CopyToHere,

        /// <summary>
        /// Moves the items from this control.
        /// </summary>
        MoveFromHere,

        /// <summary>
        /// Copies the items from this control.
        /// </summary>
        CopyFromHere,
    }
}

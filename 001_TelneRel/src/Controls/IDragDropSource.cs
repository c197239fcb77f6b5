namespace TelneRel.Controls
{
    /// <summary>A control that items are dragged from, as a DragAndDropListBox sees the source of a drop.</summary>
    public interface IDragDropSource
    {
        string DragDropGroup { get; }
        bool IsDragDropCopySource { get; }
        bool IsDragDropMoveSource { get; }
        object[] GetSelectedItems();
        void RemoveSelectedItems(ref int itemIndexToAjust);
        void OnDropped(DroppedEventArgs e);
    }
}

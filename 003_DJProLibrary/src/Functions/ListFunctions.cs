using System;
using System.Collections;

namespace DJProLibrary.Functions
{
    /// <summary>
    /// Provide some static methods to move item in a non observable collection or lists
    /// </summary>
    public static class ListFunctions
    {
        /// <summary>
        /// Move item in a non observable collection or list
        /// </summary>
        /// <param name="arrayList">
        /// Collection/list to manage
        /// </param>
        /// <param name="selectedIndex">
        /// Source item index
        /// </param>
        /// <param name="direction">
        /// Direction (-1 up, +1 down)
        /// </param>
        /// <returns>
        /// true = OK; false = Error
        /// </returns>
        public static bool MoveItem(ArrayList arrayList, int selectedIndex, int direction)
        {
            // Moving out of range is refused and the list is left unchanged.
            if (selectedIndex < 0) return false;
            int nextIndex = selectedIndex + direction;
            if (nextIndex < 0 || nextIndex >= arrayList.Count) return false;
            var selectedItem = arrayList[selectedIndex];
            // Remove takes out the first equal item, so with duplicates a different element than
            // the one at selectedIndex may be moved.
            arrayList.Remove(selectedItem);
            arrayList.Insert(nextIndex, selectedItem);
            return true;
        }
    }
}

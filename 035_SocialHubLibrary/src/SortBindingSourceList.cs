using TelneRel.Logger;

namespace SocialHubLibrary
{
    /// <summary>
    /// The sortable binding list of the plugins' messages (TelneRel's SortableBindingList).
    /// </summary>
    public class SortBindingSourceList<T> : SortableBindingList<T>
    {
    }
}

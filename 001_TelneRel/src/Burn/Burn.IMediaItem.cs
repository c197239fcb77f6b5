using TelneRel.Burn.IMAPI2.Interop;
using System.Drawing;

namespace TelneRel.Burn
{
    /// <summary>
    /// Interface representing a physical file system item.
    /// </summary>
    public interface IMediaItem
    {
        /// <summary>
        /// Gets the full path of this item.
        /// </summary>
        string Path { get; }
        /// <summary>
        /// Gets the size of this item on disc.
        /// </summary>
        long SizeOnDisc { get; }
        /// <summary>
        /// Represents the bitmap image of this item. Returns null if the item cannot be found.
        /// </summary>
        Image FileIconImage { get; }
        /// <summary>
        /// Add the item to the file system.
        /// </summary>
        /// <param name="rootItem">root directry on the disc</param>
        /// <returns>if succeded</returns>
        bool AddToFileSystem(IFsiDirectoryItem rootItem);
    }
}

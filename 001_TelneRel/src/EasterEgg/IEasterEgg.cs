namespace TelneRel.EasterEgg
{
    using System;
    using System.Windows.Forms;

    /// <summary>
    /// Signature of the refresh event handler.
    /// </summary>
    /// <param name="egg">Raising egg.</param>
    /// <param name="action">Required action.</param>
    public delegate void RefreshRequest(IEasterEgg egg, Action action);

    /// <summary>
    /// Interface for EasterEggs.
    /// </summary>
    public interface IEasterEgg : IDisposable
    {
        /// <summary>
        /// Invokes when the egg needs to refresh something (for simple repainting)
        /// </summary>
        event RefreshRequest OnRefreshRequest;

        /// <summary>
        /// Key of the egg.
        /// </summary>
        string Key { get; }

        /// <summary>
        /// Method to initialize the easter egg.
        /// </summary>
        /// <param name="f">Owner - can be null</param>
        /// <returns>True if successful initialized, otherwise false.</returns>
        bool Initialize(Form f);
    }
}

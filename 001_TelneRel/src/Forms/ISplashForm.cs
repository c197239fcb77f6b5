using System.Runtime.InteropServices;

namespace TelneRel.Forms
{
    /// <summary>
    /// Exposed to COM as an IDispatch interface under a fixed GUID, so changing the GUID breaks
    /// callers registered against it.
    /// </summary>
    [ComVisible(true)]
    [Guid("AFE4A189-1141-4342-A262-9BE203E8606C")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface ISplashForm
    {
        /// <summary>
        /// Gets or sets 'Caption'.
        /// </summary>
        /// <value>The 'Caption'.</value>
        string Caption { set; get; }

        /// <summary>
        /// Gets or sets 'SubCaption'.
        /// </summary>
        /// <value>The 'SubCaption'.</value>
        string SubCaption { set; get; }

        /// <summary>
        /// Gets or sets 'VersionCaption'.
        /// </summary>
        /// <value>The 'VersionCaption'.</value>
        string VersionCaption { set; get; }

        /// <summary>
        /// COM has no overloads, so these four are exported under decorated names. Keep their order
        /// stable.
        /// </summary>
        void Initialize(int hSplash, double appDateTime, string appVersion, int progressBarColor);
        void Initialize(int hSplash, double appDateTime, string appVersion);
        void Initialize(int hSplash, double appDateTime);
        void Initialize(int hSplash);
        void AsyncShow();
        void AsyncClose();
        void AsyncShowProgress(string sText, double dPercent);
        void Dispose(bool disposing);
    }
}

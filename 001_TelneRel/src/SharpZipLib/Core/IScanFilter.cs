namespace TelneRel.SharpZipLib.Core
{
    /// <summary>
    /// Scanning filter behaviors.
    /// </summary>
    public interface IScanFilter
    {
        /// <summary>
        /// Test a name to see if it matches the filter.
        /// </summary>
        /// <param name="name">The name to test.</param>
        /// <returns>true if the name matches, false otherwise.</returns>
        bool IsMatch(string name);
    }
}

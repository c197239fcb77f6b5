namespace TelneRel.Cassini
{
    using System.Net;

    /// <summary>
    /// The port mode defines how the Cassini dev web server will run on its port.
    /// </summary>
    public enum PortMode
    {
        /// <summary>
        /// FirstAvailable is 0, so an unset PortMode is FirstAvailable.
        /// </summary>
        FirstAvailable,
        Specific,
    }

    public interface IRules
    {
        /// <summary>
        /// Removes the hosts file entry for the given IP address - hostname pair.
        /// </summary>
        /// <param name="ipAddress">IP address to be removed.</param>
        /// <param name="hostname">Hostname to be removed.</param>
        /// <returns>1 if successful, 0 otherwise.</returns>
        int RemoveHostEntry(string ipAddress, string hostname);

        /// <summary>
        /// Adds an IP Address - Hostname pair to the hosts file.
        /// </summary>
        /// <param name="ipAddress">IP Address as a string.</param>
        /// <param name="hostname">Hostname as a string.</param>
        /// <returns>1 if successful, 0 otherwise.</returns>
        int AddHostEntry(string ipAddress, string hostname);

        /// <summary>
        /// Gets the first consecutive unbound port within the given port range.
        /// </summary>
        /// <param name="rangeStart">Start of the port range to search.</param>
        /// <param name="rangeEnd">End of the port range to search.</param>
        /// <param name="includeIdlePorts">If true, searches for ports bound but idle.</param>
        /// <returns>First available port.</returns>
        ushort GetAvailablePort(ushort rangeStart, ushort rangeEnd, IPAddress ip,
                                       bool includeIdlePorts);

        /// <summary>
        /// Returns IP address from an IP address string.
        /// </summary>
        /// <param name="ipString">IP address string.</param>
        /// <returns>IP address.</returns>
        IPAddress ParseIPString(string ipString);

        /// <summary>
        /// Checks to make sure that the hostname is syntactically valid.
        /// </summary>
        /// <param name="hostname">Hostname to validate.</param>
        /// <returns>True if valid, false otherwise.</returns>
        bool ValidateHostName(string hostname);

        /// <summary>
        /// Returns an IPAddress built from an IPMode, an IPv6 switch and a string; unlike
        /// ParseIPString it also takes the mode.
        /// </summary>
        IPAddress ParseIP(IPMode ipmode, bool v6, string ipString);

        /// <summary>
        /// Returns nothing, so it cannot report invalid arguments through a return value.
        /// </summary>
        void ValidateArgs(CommandLineArguments args);
    }
}

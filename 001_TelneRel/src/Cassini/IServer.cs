namespace TelneRel.Cassini
{
    using System;
    using System.Net;

    /// <summary>
    /// The run mode defines the operating mode of the Cassini dev web server.
    /// </summary>
    public enum RunMode
    {
        /// <summary>
        /// Server is 0 and so the default RunMode.
        /// </summary>
        Server,
        Hostsfile,
    }

    public enum RunState
    {
        /// <summary>
        /// Idle is 0, so an unset RunState reads as Idle.
        /// </summary>
        Idle,
        Running,
    }

    public interface IServer : IDisposable
    {
        string HostName { get; }

        IPAddress IPAddress { get; }

        string VirtualPath { get; }

        string PhysicalPath { get; }

        int Port { get; }

        string RootUrl { get; }

        void Start();

        void Stop();

        event EventHandler Stopped;
    }
}

namespace TelneRel.Cassini
{
    using System;

    /// <summary>
    /// None is 0 and so the default ErrorField; each other member names one setting.
    /// </summary>
    public enum ErrorField
    {
        None = 0,
        ApplicationPath,
        VirtualPath,
        HostName,
        IsAddHost,
        IPAddress,
        IPAddressAny,
        IPAddressLoopBack,
        Port,
        PortRangeStart,
        PortRangeEnd,
        PortRange,
    }

    /// <summary>
    /// The IP Mode enumeration specifies whether the server is running in 
    /// Local (Loopback) mode, in any-IP (Any) mode or with a specified IP.
    /// </summary>
    public enum IPMode
    {
        /// <summary>
        /// Loopback is 0, so an unset IPMode is Loopback.
        /// </summary>
        Loopback,
        Any,
        Specific,
    }

    /// <summary>
    /// Exposes Server and View and is IDisposable, so the holder must dispose it when done.
    /// </summary>
    public interface IPresenter : IDisposable
    {
        IServer Server { get; }

        IView View { get; }

        void InitializeView(IView view, CommandLineArguments args);

        void Start(CommandLineArguments args);

        void Stop(bool removeHostEntry);
    }
}

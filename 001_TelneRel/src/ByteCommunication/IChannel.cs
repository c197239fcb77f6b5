/*
 * Common channel contract: connection check, starting and stopping of receiving, settings, and a
 * verbose logging switch.
 */
namespace TelneRel.ByteCommunication
{
    using System;

    public interface IChannel : IDisposable
    {
        bool IsConnected();

        bool StartReceiving();

        bool StopReceiving();

        IChannelSettings Settings { get; set; }

        bool LogVerbose { get; set; }
    }
}

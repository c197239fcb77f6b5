/*
 * Byte-level channel contract: initialize with a shared input byte list, optionally with a logger,
 * then send commands or raw bytes.
 */
namespace TelneRel.ByteCommunication
{
    using System;
    using System.Collections.Generic;

    public interface IByteChannel : IChannel, IDisposable
    {
        DateTime LastReceivedByteDate { get; }

        bool Initialize(List<byte> inputQueue);

        bool Initialize(List<byte> inputQueue, ByteLogger byteLogger);

        bool Send(ICommand command);

        bool Send(byte[] command);
    }
}

/*
 * Text-based channel contract: initialize with a shared list of incoming strings, then send
 * strings.
 */
namespace TelneRel.ByteCommunication
{
    using System;
    using System.Collections.Generic;

    public interface IStringChannel : IChannel, IDisposable
    {
        bool Initialize(List<string> inputQueue);

        bool Send(string command);
    }
}

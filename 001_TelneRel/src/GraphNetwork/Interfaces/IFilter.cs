/*
 * Defines a graph-network node with a name, a caption, an identifier, input and output pin lists,
 * and execute and reset operations.
 */
using System.Collections.Generic;

namespace TelneRel.GraphNetwork.Interfaces
{
    public interface IFilter
    {
        string Caption { set; get; }
        string Name { set; get; }
        NWGuid GUID { get; }
        List<IPin> InputPins { get; }
        List<IPin> OutputPins { get; }

        bool IsValid { get; }
        void Execute();
        void Reset();
    }
}

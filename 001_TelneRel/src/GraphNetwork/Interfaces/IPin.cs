/*
 * Describes a pin: its direction, a name, an untyped data value with a string form, and the list
 * of types it accepts.
 */
using System;
using System.Collections.Generic;

namespace TelneRel.GraphNetwork.Interfaces
{
    public enum PinDirection
    {
        Input,
        Output
    }


    public interface IPin
    {
        bool IsValid { get; }
        string Name { set; get; }
        PinDirection Direction { get; }

        object Data { set; get; }
        string GetDataString { get; }

        List<Type> ValidTypes { get; }
    }
}

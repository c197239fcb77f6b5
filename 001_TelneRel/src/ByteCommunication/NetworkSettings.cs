using System;
using System.Net.Sockets;
using TelneRel.Logger;
using TelneRel.Functions;
namespace TelneRel.ByteCommunication
{
    public class NetworkSettings : IChannelSettings, ICloneable
    {
        public NetworkSettings(ProtocolType pType, ushort lPort, ushort cPort, string ip, ushort max)
        {
            Protocol = pType;
            ControllerIPAddress = ip;
            ControllerPort = cPort;
            LocalPort = lPort;
            MaxLength = max;
        }
        public NetworkSettings(ProtocolType pType, ushort lPort, ushort cPort, string ip)
            : this(pType, lPort, cPort, ip, 29)
        { }
        public NetworkSettings(ProtocolType pType, ushort lPort, ushort cPort)
            : this(pType, lPort, cPort, "127.0.0.1")
        { }
        public NetworkSettings(ProtocolType pType, ushort lPort)
            : this(pType, lPort, 5000)
        { }
        public NetworkSettings(ProtocolType pType)
            : this(pType, 4000)
        { }
        public NetworkSettings()
            : this(ProtocolType.Tcp)
        { }

        public ProtocolType Protocol { get; set; }
        public string ControllerIPAddress { get; set; }
        public ushort ControllerPort { get; set; }
        public ushort LocalPort { get; set; }
        public ushort MaxLength { get; set; }

        /// <summary>
        /// Copies all five properties. They are value types or strings, so changing the clone does
        /// not affect the original.
        /// </summary>
        public object Clone()
        {
            NetworkSettings clone = new NetworkSettings();
            clone.Protocol = Protocol;
            clone.ControllerIPAddress = ControllerIPAddress;
            clone.ControllerPort = ControllerPort;
            clone.LocalPort = LocalPort;
            clone.MaxLength = MaxLength;
            return clone;
        }
    }
}

/*
 * Holds the MOS channel configuration. The constructor sets the defaults: disabled, master mode,
 * empty strings, ports 10540 and 10541, status interval 1000, master port 8090 and master instance
 * 0. Clone copies every property into a new instance.
 */
using System;
using TelneRel.Logger;
using TelneRel.Functions;
namespace TelneRel.ByteCommunication
{
    public class MOSSettings : IChannelSettings, ICloneable
    {
        /// <summary>
        /// Strings start empty rather than null. AckCommand gets no default and stays null, so
        /// MOSChannel sends no acknowledgements until one is assigned.
        /// </summary>
        public MOSSettings()
        {
            Enabled = false;
            Mode = MOSObjectSyncMode.master;
            ChannelId = String.Empty;
            DeviceId = String.Empty;
            NCSId = String.Empty;
            NCSIpAddress = String.Empty;
            LowerPort = 10540;
            UpperPort = 10541;
            Repository = String.Empty;
            StatusInterval = 1000;
            MasterIpAddress = String.Empty;
            MasterPort = 8090;
            MasterInstance = 0;
            IpAddress = String.Empty;
        }

        public string ChannelId { get; set; }
        public string DeviceId { get; set; }
        
        public string  NCSIpAddress { get; set; }
        public string NCSId { get; set; }
        /// <summary>
        /// MOSChannel listens and replies on LowerPort or UpperPort depending on its IsLower flag.
        /// </summary>
        public ushort LowerPort { get; set; }
        public ushort UpperPort { get; set; }
        public string Repository { get; set; }
        public int StatusInterval { get; set; }

        public MOSObjectSyncMode Mode { get; set; }

        public string MasterIpAddress { get; set; }
        public uint MasterPort { get; set; }
        public ushort MasterInstance { get; set; }

        public bool Enabled { get; set; }

        public ICommand AckCommand { get; set; }

        public string IpAddress { get; set; }

        /// <summary>
        /// Every property is copied, but the copy is shallow: the clone and the original share the
        /// same AckCommand object.
        /// </summary>
        public object Clone()
        {
            MOSSettings clone = new MOSSettings();
            clone.ChannelId = ChannelId;
            clone.DeviceId = DeviceId;
            clone.NCSId = NCSId;
            clone.NCSIpAddress = NCSIpAddress;
            clone.Mode = Mode;
            clone.Enabled = Enabled;
            clone.LowerPort = LowerPort;
            clone.UpperPort = UpperPort;
            clone.AckCommand = AckCommand;
            clone.Repository = Repository;
            clone.StatusInterval = StatusInterval;
            clone.MasterIpAddress = MasterIpAddress;
            clone.MasterPort = MasterPort;
            clone.MasterInstance = MasterInstance;
            clone.IpAddress = IpAddress;
            return clone;
        }
    }
}

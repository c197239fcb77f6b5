using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using BackEnd.Tests.Servers;
using TelneRel.SNMP;
using TIGER.SNMP;
using Xunit;

namespace BackEnd.Tests.SNMP
{
    public class SnmpTests
    {
        private static string WaitFor(Snmpd device, string oid, string value)
        {
            string got = null;
            for (int i = 0; i < 30 && (got = device.Get(oid)) != value; i++) Thread.Sleep(100);
            return got;
        }

        [Fact]
        public void TigerWritesRadioTextDatasetAndSourceAndReadsTheDeviceBack()
        {
            using (Snmpd device = new Snmpd())
            {
                Tiger tiger = new Tiger();
                Assert.True(tiger.SetRT("127.0.0.1", device.Port, 1000, "Blue Night - Ann Lee") > 0);
                tiger.SetActiveDataset("127.0.0.1", device.Port, 1000, 3);
                tiger.SetInputSource("127.0.0.1", device.Port, 1000, 2);
                Assert.Equal("\"Blue Night - Ann Lee\"", WaitFor(device, Snmpd.RadioText, "\"Blue Night - Ann Lee\""));
                Assert.Equal("3", WaitFor(device, Snmpd.ActiveDataset, "3"));

                TigerResult source = tiger.GetInputSource("127.0.0.1", device.Port, 1000);
                Assert.Equal(0, source.ErrorStatus);
                Assert.Equal(new byte[] { 2 }, source.Value);
                Assert.Equal(new byte[] { 3 }, tiger.GetActiveDataset("127.0.0.1", device.Port, 1000).Value);
                Assert.Equal(new byte[] { 1 }, tiger.GetMPXStatus("127.0.0.1", device.Port, 1000).Value);
                // 750 in the fewest bytes.
                Assert.Equal(new byte[] { 0x02, 0xEE }, tiger.GetMPXDeviation("127.0.0.1", device.Port, 1000).Value);

                // Each request closes its socket: forty more leave no descriptor open.
                int open = System.IO.Directory.GetFiles("/proc/self/fd").Length;
                for (int i = 0; i < 20; i++) tiger.SetRT("127.0.0.1", device.Port, 1000, "Blue Night - Ann Lee");
                for (int i = 0; i < 20; i++) tiger.GetMPXStatus("127.0.0.1", device.Port, 1000);
                Assert.True(System.IO.Directory.GetFiles("/proc/self/fd").Length < open + 10);
            }
        }

        [Fact]
        public void GetSetAndGetBulkAnswerWithTheDevicesValuesAndErrors()
        {
            using (Snmpd device = new Snmpd())
            {
                SNMP_PACKET set = global::SNMP.set(SNMP_TYPE.SetRequest, "127.0.0.1", device.Port, "private", Snmpd.RadioText, SNMP_TYPE.OctetString, Encoding.ASCII.GetBytes("Morning show"));
                Assert.Equal(0, set.ErrorStatus);
                Assert.Equal("\"Morning show\"", device.Get(Snmpd.RadioText));

                SNMP_PACKET get = global::SNMP.get(SNMP_TYPE.GetRequest, "127.0.0.1", device.Port, "public", Snmpd.RadioText);
                Assert.Equal(SNMP_TYPE.ResponsePdu, get.Type);
                Assert.Equal("public", get.Community);
                SNMP_VARIABLE text = get.Variables.Single();
                Assert.Equal(Snmpd.RadioText, text.CommandOID);
                Assert.Equal("Morning show", global::SNMP.GetStringFromValue(text.Type, text.Value));

                // A v1 agent answers noSuchName (2) for the first binding it can't write or find.
                Assert.Equal(2, global::SNMP.set(SNMP_TYPE.SetRequest, "127.0.0.1", device.Port, "public", Snmpd.InputSource, SNMP_TYPE.Unsigned32, new byte[] { 5 }).ErrorStatus);
                SNMP_PACKET missing = global::SNMP.get(SNMP_TYPE.GetRequest, "127.0.0.1", device.Port, "public", "1.3.6.1.4.1.27295.9.9.0");
                Assert.Equal(2, missing.ErrorStatus);
                Assert.Equal(1, missing.ErrorIndex);
                // No agent: the empty packet.
                Assert.Equal(-1, global::SNMP.get(SNMP_TYPE.GetRequest, "127.0.0.1", LocalServer.FreePort(), "public", Snmpd.RadioText, 300).ErrorStatus);

                int length = 0;
                byte[] bulk = global::SNMP.CreateV2SMNPRequest(SNMP_TYPE.GetBulkRequestPdu, 0, 5, "public", new List<string> { "1.3.6.1.4.1.27295.2.1" }, SNMP_TYPE.Null, null, ref length);
                SNMP_PACKET next = global::SNMP.GetPacket(global::SNMP.Send("127.0.0.1", device.Port, bulk, length, 1000));
                Assert.Equal((int)VersionCode.V2, next.Version);
                Assert.Equal(new[] { Snmpd.InputSource, Snmpd.ActiveDataset, Snmpd.MPXStatus, Snmpd.MPXDeviation, Snmpd.RadioText }, next.Variables.Select(v => v.CommandOID));
                Assert.Equal("750", global::SNMP.GetStringFromValue(next.Variables[3].Type, next.Variables[3].Value));

                // Unsigned numbers given as text are written in their type and read back.
                foreach (KeyValuePair<SNMP_TYPE, string> number in new Dictionary<SNMP_TYPE, string> { { SNMP_TYPE.Counter32, "4000000000" }, { SNMP_TYPE.Gauge32, "750" }, { SNMP_TYPE.Counter64, "5000000000" } })
                    Assert.Equal(number.Value, global::SNMP.GetStringFromValue(number.Key, global::SNMP.GetValueFromString(number.Key, number.Value)));
                // A date's eleven bytes, the year's 0xEA among them, come back as the date.
                System.DateTime date = new System.DateTime(2026, 12, 17, 10, 30, 5, 300);
                Assert.Equal(date, global::SNMP.GetDateTimeFromOctetString(global::SNMP.GetDateAndTimeFromDateTime(date)));
            }
        }

        /// <summary>An agent's values, found by their MIB attributes.</summary>
        public class Agent
        {
            [MibOID("1.3.6.1.4.1.27295.7.1")] [MibType(SNMP_TYPE.OctetString)] public string Name { get; set; }
            [MibOID("1.3.6.1.4.1.27295.7.2")] [MibType(SNMP_TYPE.Integer32)] public int Level { get; set; }
        }

        private static SNMP_PACKET Request(SNMP_TYPE type, string oid)
        {
            return new SNMP_PACKET { Type = type, Community = "public", Variables = new List<SNMP_VARIABLE> { new SNMP_VARIABLE(oid, SNMP_TYPE.Null, null) } };
        }

        [Fact]
        public void AnAgentClassAnswersGetAndGetNextFromItsAttributes()
        {
            Agent agent = new Agent { Name = "desk", Level = 7 };
            SNMP_PACKET reply = global::SNMP.GetPacket(global::SNMP.ReplyGet(Request(SNMP_TYPE.GetRequest, "1.3.6.1.4.1.27295.7.1.0"), agent));
            Assert.Equal("desk", global::SNMP.GetStringFromValue(reply.Variables[0].Type, reply.Variables[0].Value));
            // An OID the agent doesn't hold is noSuchName (2).
            Assert.Equal(2, global::SNMP.GetPacket(global::SNMP.ReplyGet(Request(SNMP_TYPE.GetRequest, "1.3.6.1.4.1.27295.7.9.0"), agent)).ErrorStatus);

            // GetNext goes from one value to the next, and from the subtree to its first value.
            Assert.Equal("1.3.6.1.4.1.27295.7.2.0", global::SNMP.GetPacket(global::SNMP.GetResponse(Request(SNMP_TYPE.GetNextRequestPdu, "1.3.6.1.4.1.27295.7.1.0"), agent).ToBytes()).Variables.Single().CommandOID);
            Assert.Equal("1.3.6.1.4.1.27295.7.1.0", global::SNMP.GetPacket(global::SNMP.GetResponse(Request(SNMP_TYPE.GetNextRequestPdu, "1.3.6.1.4.1.27295.7"), agent).ToBytes()).Variables.Single().CommandOID);
        }

        [Fact]
        public void TrapsAreEncodedAndParsedBack()
        {
            using (UdpClient receiver = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0)))
            {
                receiver.Client.ReceiveTimeout = 3000;
                int port = ((IPEndPoint)receiver.Client.LocalEndPoint).Port;
                List<SNMP_VARIABLE> vars = new List<SNMP_VARIABLE> { new SNMP_VARIABLE(Snmpd.RadioText, SNMP_TYPE.OctetString, Encoding.ASCII.GetBytes("off air")) };
                IPEndPoint from = null;

                Assert.True(global::SNMP.SendTrap("127.0.0.1", vars, VersionCode.V1, "1.3.6.1.4.1.27295.11", port, "traps", TRAP_GENERIC_CODE.EnterpriseSpecific, 4, 1234));
                byte[] v1 = receiver.Receive(ref from);
                Assert.True(global::SNMP.IsTrap(v1));
                SNMP_PACKET trap = global::SNMP.GetTrap(v1);
                Assert.Equal(SNMP_TYPE.TrapV1Pdu, trap.Type);
                Assert.Equal("1.3.6.1.4.1.27295.11", trap.Trap.Enterprise);
                Assert.Equal(TRAP_GENERIC_CODE.EnterpriseSpecific, trap.Trap.Generic);
                Assert.Equal(4, trap.Trap.Specific);
                Assert.Equal(1234u, trap.Trap.TimeStamp);
                Assert.Equal("traps", trap.Trap.Community);
                Assert.Equal("off air", global::SNMP.GetStringFromValue(trap.Trap.Variables[0].Type, trap.Trap.Variables[0].Value));

                // v2: sysUpTime.0 and snmpTrapOID.0 come first.
                Assert.True(global::SNMP.SendTrap("127.0.0.1", vars, VersionCode.V2, "1.3.6.1.4.1.27295.11", port, "traps", TRAP_GENERIC_CODE.EnterpriseSpecific, 4, 1234));
                trap = global::SNMP.GetTrap(receiver.Receive(ref from));
                Assert.Equal((int)VersionCode.V2, trap.Version);
                Assert.Equal("1.3.6.1.4.1.27295.11", trap.Trap.Enterprise);
                Assert.Equal(1234u, trap.Trap.TimeStamp);
                Assert.Equal(new[] { "1.3.6.1.2.1.1.3.0", "1.3.6.1.6.3.1.1.4.1.0", Snmpd.RadioText }, trap.Trap.Variables.Select(v => v.CommandOID));

                // An inform nobody answers fails.
                Assert.False(global::SNMP.SendTrap("127.0.0.1", vars, VersionCode.V3, "1.3.6.1.4.1.27295.11", port, "traps", TRAP_GENERIC_CODE.EnterpriseSpecific, 4, 1234));
            }
        }
    }
}

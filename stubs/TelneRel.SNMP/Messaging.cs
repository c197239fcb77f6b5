// Stands in for the SNMP library's messages, which no registry serves: SNMP v1 and v2c messages
// (RFC 1157, RFC 3416) as 034's SNMP.cs builds, sends and reads them. A message is
// SEQUENCE { version, community, PDU }; the community is what the callers read as
// Parameters.UserName.
using System;
using System.Collections.Generic;
using System.Formats.Asn1;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using TelneRel.SNMP.Security;

namespace TelneRel.SNMP.Messaging
{
    public interface ISnmpPdu
    {
        SNMP_TYPE TypeCode { get; }
        Integer32 RequestId { get; }
        Integer32 ErrorStatus { get; }
        Integer32 ErrorIndex { get; }
        IList<Variable> Variables { get; }
    }

    public interface ISnmpMessage
    {
        VersionCode Version { get; }
        SecurityParameters Parameters { get; }
        Scope Scope { get; }
        byte[] ToBytes();
        /// <summary>Sends the message in one UDP datagram.</summary>
        void Send(IPEndPoint receiver);
    }

    public sealed class SecurityParameters
    {
        internal SecurityParameters(OctetString userName) { UserName = userName; }

        /// <summary>The community of a v1 or v2c message.</summary>
        public OctetString UserName { get; private set; }
    }

    public sealed class Scope
    {
        internal Scope(ISnmpPdu pdu) { Pdu = pdu; }

        public ISnmpPdu Pdu { get; private set; }
    }

    /// <summary>
    /// Every PDU but the v1 trap: request-id, error-status, error-index and the bindings. In a
    /// GetBulk request the two error fields carry non-repeaters and max-repetitions.
    /// </summary>
    internal class Pdu : ISnmpPdu
    {
        public Pdu(SNMP_TYPE type, int requestId, int errorStatus, int errorIndex, IList<Variable> variables)
        {
            TypeCode = type;
            RequestId = new Integer32(requestId);
            ErrorStatus = new Integer32(errorStatus);
            ErrorIndex = new Integer32(errorIndex);
            Variables = variables ?? new List<Variable>();
        }

        protected Pdu() { }

        public SNMP_TYPE TypeCode { get; protected set; }
        public Integer32 RequestId { get; protected set; }
        public Integer32 ErrorStatus { get; protected set; }
        public Integer32 ErrorIndex { get; protected set; }
        public IList<Variable> Variables { get; protected set; }

        public virtual void Write(AsnWriter writer)
        {
            writer.PushSequence(DataFactory.Tag(TypeCode));
            writer.WriteInteger(RequestId.ToInt32());
            writer.WriteInteger(ErrorStatus.ToInt32());
            writer.WriteInteger(ErrorIndex.ToInt32());
            WriteVariables(writer);
            writer.PopSequence(DataFactory.Tag(TypeCode));
        }

        protected void WriteVariables(AsnWriter writer)
        {
            writer.PushSequence();
            foreach (Variable v in Variables)
            {
                writer.PushSequence();
                writer.WriteObjectIdentifier(v.Id.ToString());
                DataFactory.Write(writer, v.Data ?? new Null());
                writer.PopSequence();
            }
            writer.PopSequence();
        }

        protected static IList<Variable> ReadVariables(AsnReader pdu)
        {
            List<Variable> variables = new List<Variable>();
            AsnReader list = pdu.ReadSequence();
            while (list.HasData)
            {
                AsnReader binding = list.ReadSequence();
                variables.Add(new Variable(new ObjectIdentifier(binding.ReadObjectIdentifier()), DataFactory.Read(binding)));
            }
            return variables;
        }

        public static Pdu Read(AsnReader message)
        {
            Asn1Tag tag = message.PeekTag();
            SNMP_TYPE type = DataFactory.Type(tag);
            AsnReader pdu = message.ReadSequence(tag);
            if (type == SNMP_TYPE.TrapV1Pdu) return new TrapV1Pdu(pdu);
            int requestId = (int)pdu.ReadInteger();
            int errorStatus = (int)pdu.ReadInteger();
            int errorIndex = (int)pdu.ReadInteger();
            return new Pdu(type, requestId, errorStatus, errorIndex, ReadVariables(pdu));
        }
    }

    /// <summary>The v1 trap PDU: enterprise, agent address, generic and specific codes, time stamp and bindings.</summary>
    internal sealed class TrapV1Pdu : Pdu
    {
        public TrapV1Pdu(ObjectIdentifier enterprise, IPAddress agent, TRAP_GENERIC_CODE generic, int specific, uint timeStamp, IList<Variable> variables)
            : base(SNMP_TYPE.TrapV1Pdu, 0, 0, 0, variables)
        {
            Enterprise = enterprise;
            Agent = agent;
            Generic = generic;
            Specific = specific;
            TimeStamp = timeStamp;
        }

        public TrapV1Pdu(AsnReader pdu)
        {
            TypeCode = SNMP_TYPE.TrapV1Pdu;
            RequestId = ErrorStatus = ErrorIndex = Integer32.Zero;
            Enterprise = new ObjectIdentifier(pdu.ReadObjectIdentifier());
            Agent = new IPAddress(pdu.ReadOctetString(DataFactory.Tag(SNMP_TYPE.IPAddress)));
            Generic = (TRAP_GENERIC_CODE)(int)pdu.ReadInteger();
            Specific = (int)pdu.ReadInteger();
            pdu.TryReadUInt32(out uint timeStamp, DataFactory.Tag(SNMP_TYPE.TimeTicks));
            TimeStamp = timeStamp;
            Variables = ReadVariables(pdu);
        }

        public ObjectIdentifier Enterprise { get; private set; }
        public IPAddress Agent { get; private set; }
        public TRAP_GENERIC_CODE Generic { get; private set; }
        public int Specific { get; private set; }
        public uint TimeStamp { get; private set; }

        public override void Write(AsnWriter writer)
        {
            writer.PushSequence(DataFactory.Tag(TypeCode));
            writer.WriteObjectIdentifier(Enterprise.ToString());
            writer.WriteOctetString(Agent.GetAddressBytes(), DataFactory.Tag(SNMP_TYPE.IPAddress));
            writer.WriteInteger((int)Generic);
            writer.WriteInteger(Specific);
            writer.WriteInteger((long)TimeStamp, DataFactory.Tag(SNMP_TYPE.TimeTicks));
            WriteVariables(writer);
            writer.PopSequence(DataFactory.Tag(TypeCode));
        }
    }

    /// <summary>What every message shares: version, community and PDU, and their encoding.</summary>
    public abstract class SnmpMessage : ISnmpMessage
    {
        internal SnmpMessage(VersionCode version, OctetString community, Pdu pdu)
        {
            Version = version;
            Parameters = new SecurityParameters(community);
            Scope = new Scope(pdu);
        }

        public VersionCode Version { get; private set; }
        public SecurityParameters Parameters { get; private set; }
        public Scope Scope { get; private set; }

        public byte[] ToBytes()
        {
            AsnWriter writer = new AsnWriter(AsnEncodingRules.BER);
            writer.PushSequence();
            writer.WriteInteger((int)Version);
            writer.WriteOctetString(Parameters.UserName.GetBytes());
            ((Pdu)Scope.Pdu).Write(writer);
            writer.PopSequence();
            return writer.Encode();
        }

        public void Send(IPEndPoint receiver)
        {
            using (UdpClient udp = new UdpClient(receiver.AddressFamily))
            {
                byte[] bytes = ToBytes();
                udp.Send(bytes, bytes.Length, receiver);
            }
        }
    }

    public sealed class GetRequestMessage : SnmpMessage
    {
        public GetRequestMessage(int requestId, VersionCode version, OctetString community, IList<Variable> variables)
            : base(version, community, new Pdu(SNMP_TYPE.GetRequest, requestId, 0, 0, variables)) { }

        internal GetRequestMessage(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }
    }

    public sealed class SetRequestMessage : SnmpMessage
    {
        public SetRequestMessage(int requestId, VersionCode version, OctetString community, IList<Variable> variables)
            : base(version, community, new Pdu(SNMP_TYPE.SetRequest, requestId, 0, 0, variables)) { }

        internal SetRequestMessage(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }
    }

    /// <summary>Only in v2c: the non-repeaters and max-repetitions take the error fields' places.</summary>
    public sealed class GetBulkRequestMessage : SnmpMessage
    {
        public GetBulkRequestMessage(int requestId, VersionCode version, OctetString community, int nonRepeaters, int maxRepetitions, IList<Variable> variables)
            : base(version, community, new Pdu(SNMP_TYPE.GetBulkRequestPdu, requestId, nonRepeaters, maxRepetitions, variables)) { }

        internal GetBulkRequestMessage(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }
    }

    /// <summary>A request this library has no class of its own for, such as GetNext, kept as it came.</summary>
    internal sealed class RequestMessage : SnmpMessage
    {
        internal RequestMessage(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }
    }

    public sealed class ResponseMessage : SnmpMessage
    {
        public ResponseMessage(int requestId, VersionCode version, OctetString community, ErrorCode error, int index, IList<Variable> variables)
            : base(version, community, new Pdu(SNMP_TYPE.ResponsePdu, requestId, (int)error, index, variables)) { }

        internal ResponseMessage(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }

        public ErrorCode ErrorStatus { get { return (ErrorCode)Scope.Pdu.ErrorStatus.ToInt32(); } }

        public int ErrorIndex { get { return Scope.Pdu.ErrorIndex.ToInt32(); } }
    }

    public sealed class TrapV1Message : SnmpMessage
    {
        public TrapV1Message(VersionCode version, IPAddress agent, OctetString community, ObjectIdentifier enterprise, TRAP_GENERIC_CODE generic, int specific, uint timeStamp, IList<Variable> variables)
            : base(version, community, new TrapV1Pdu(enterprise, agent, generic, specific, timeStamp, variables)) { }

        internal TrapV1Message(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }

        private TrapV1Pdu Trap { get { return (TrapV1Pdu)Scope.Pdu; } }

        public OctetString Community { get { return Parameters.UserName; } }
        public ObjectIdentifier Enterprise { get { return Trap.Enterprise; } }
        public TRAP_GENERIC_CODE Generic { get { return Trap.Generic; } }
        public int Specific { get { return Trap.Specific; } }
        public uint TimeStamp { get { return Trap.TimeStamp; } }
    }

    /// <summary>
    /// A v2 notification: its first two bindings are sysUpTime.0 (the time stamp) and
    /// snmpTrapOID.0 (the enterprise), followed by the caller's.
    /// </summary>
    public abstract class NotificationMessage : SnmpMessage
    {
        private const string SysUpTime = "1.3.6.1.2.1.1.3.0";
        private const string SnmpTrapOid = "1.3.6.1.6.3.1.1.4.1.0";

        internal NotificationMessage(SNMP_TYPE type, int requestId, VersionCode version, OctetString community, ObjectIdentifier enterprise, uint timeStamp, IList<Variable> variables)
            : base(version, community, new Pdu(type, requestId, 0, 0,
                new[] { new Variable(new ObjectIdentifier(SysUpTime), new TimeTicks(timeStamp)), new Variable(new ObjectIdentifier(SnmpTrapOid), enterprise) }
                .Concat(variables ?? new List<Variable>()).ToList())) { }

        internal NotificationMessage(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }

        public uint TimeStamp { get { return ((TimeTicks)Scope.Pdu.Variables[0].Data).ToUInt32(); } }

        public ObjectIdentifier Enterprise { get { return (ObjectIdentifier)Scope.Pdu.Variables[1].Data; } }
    }

    public sealed class TrapV2Message : NotificationMessage
    {
        public TrapV2Message(int requestId, VersionCode version, OctetString community, ObjectIdentifier enterprise, uint timeStamp, IList<Variable> variables)
            : base(SNMP_TYPE.TrapV2Pdu, requestId, version, community, enterprise, timeStamp, variables) { }

        internal TrapV2Message(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }
    }

    public sealed class InformRequestMessage : NotificationMessage
    {
        public InformRequestMessage(int requestId, VersionCode version, OctetString community, ObjectIdentifier enterprise, uint timeStamp, IList<Variable> variables)
            : base(SNMP_TYPE.InformRequestPdu, requestId, version, community, enterprise, timeStamp, variables) { }

        internal InformRequestMessage(VersionCode version, OctetString community, Pdu pdu) : base(version, community, pdu) { }
    }

    public static class MessageFactory
    {
        /// <summary>
        /// The messages in buffer[index, index + length), one after another. A v3 message, whose
        /// security this library does not handle, throws, as does anything that is not BER.
        /// </summary>
        public static IList<ISnmpMessage> ParseMessages(byte[] buffer, int index, int length, UserRegistry registry)
        {
            List<ISnmpMessage> messages = new List<ISnmpMessage>();
            AsnReader reader = new AsnReader(new ReadOnlyMemory<byte>(buffer, index, length), AsnEncodingRules.BER);
            while (reader.HasData)
            {
                AsnReader message = reader.ReadSequence();
                VersionCode version = (VersionCode)(int)message.ReadInteger();
                if (version == VersionCode.V3) throw new NotSupportedException("SNMPv3 messages are not handled here.");
                OctetString community = new OctetString(message.ReadOctetString());
                Pdu pdu = Pdu.Read(message);
                switch (pdu.TypeCode)
                {
                    case SNMP_TYPE.GetRequest: messages.Add(new GetRequestMessage(version, community, pdu)); break;
                    case SNMP_TYPE.SetRequest: messages.Add(new SetRequestMessage(version, community, pdu)); break;
                    case SNMP_TYPE.GetBulkRequestPdu: messages.Add(new GetBulkRequestMessage(version, community, pdu)); break;
                    case SNMP_TYPE.ResponsePdu: messages.Add(new ResponseMessage(version, community, pdu)); break;
                    case SNMP_TYPE.TrapV1Pdu: messages.Add(new TrapV1Message(version, community, pdu)); break;
                    case SNMP_TYPE.TrapV2Pdu: messages.Add(new TrapV2Message(version, community, pdu)); break;
                    case SNMP_TYPE.InformRequestPdu: messages.Add(new InformRequestMessage(version, community, pdu)); break;
                    default: messages.Add(new RequestMessage(version, community, pdu)); break;
                }
            }
            return messages;
        }
    }
}

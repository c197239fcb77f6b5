// Stands in for the SNMP library's Messenger, which no registry serves: the notifications 034's
// SNMP.SendTrap sends, over UDP.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using TelneRel.SNMP.Messaging;

namespace TelneRel.SNMP
{
    public static class Messenger
    {
        public static void SendTrapV1(IPEndPoint receiver, IPAddress agent, OctetString community, ObjectIdentifier enterprise, TRAP_GENERIC_CODE generic, int specific, uint timeStamp, IList<Variable> variables)
        {
            new TrapV1Message(VersionCode.V1, agent, community, enterprise, generic, specific, timeStamp, variables).Send(receiver);
        }

        public static void SendTrapV2(int requestId, VersionCode version, IPEndPoint receiver, OctetString community, ObjectIdentifier enterprise, uint timeStamp, IList<Variable> variables)
        {
            new TrapV2Message(requestId, version, community, enterprise, timeStamp, variables).Send(receiver);
        }

        /// <summary>
        /// Sends an inform and waits up to timeout milliseconds for the receiver's response with the
        /// same request-id; throws TimeoutException when none comes. Only v2c: privacy and report,
        /// which belong to v3, must be null.
        /// </summary>
        public static void SendInform(int requestId, VersionCode version, IPEndPoint receiver, OctetString community, ObjectIdentifier enterprise, uint timeStamp, IList<Variable> variables, int timeout, object privacy, ISnmpMessage report)
        {
            if (privacy != null || report != null) throw new NotSupportedException("SNMPv3 informs are not handled here.");
            byte[] bytes = new InformRequestMessage(requestId, version, community, enterprise, timeStamp, variables).ToBytes();
            using (UdpClient udp = new UdpClient(receiver.AddressFamily))
            {
                udp.Client.ReceiveTimeout = timeout;
                udp.Send(bytes, bytes.Length, receiver);
                DateTime end = DateTime.UtcNow.AddMilliseconds(timeout);
                while (DateTime.UtcNow < end)
                {
                    IPEndPoint from = null;
                    byte[] reply;
                    try { reply = udp.Receive(ref from); }
                    catch (SocketException) { break; }
                    if (MessageFactory.ParseMessages(reply, 0, reply.Length, new Security.UserRegistry()).OfType<ResponseMessage>().Any(r => r.Scope.Pdu.RequestId.ToInt32() == requestId))
                        return;
                }
            }
            throw new TimeoutException("No response to the inform from " + receiver + ".");
        }
    }
}

/// <summary>
/// BER type codes: the tag byte of each SNMP value and PDU. It is also the SNMP library's type
/// code (SnmpType), which is why it is compiled into that library (see SNMP.csproj). Gauge32 and
/// Unsigned32 share one code.
/// </summary>
[System.Serializable]
public enum SNMP_TYPE
{
  Integer32 = 0x02,
  OctetString = 0x04,
  Null = 0x05,
  ObjectIdentifier = 0x06,
  Sequence = 0x30,
  IPAddress = 0x40,
  Counter32 = 0x41,
  Gauge32 = 0x42,
  Unsigned32 = 0x42,
  TimeTicks = 0x43,
  Opaque = 0x44,
  Counter64 = 0x46,
  GetRequest = 0xA0,
  GetNextRequestPdu = 0xA1,
  ResponsePdu = 0xA2,
  SetRequest = 0xA3,
  TrapV1Pdu = 0xA4,
  GetBulkRequestPdu = 0xA5,
  InformRequestPdu = 0xA6,
  TrapV2Pdu = 0xA7,
}

/*
 * Marked for COM interop with no generated class interface, this class reads and writes single
 * SNMP values on a device. Each setter wraps its value in a SetRequest with community "private",
 * sends it through SNMP.SendAsync and returns that call's int. Each getter issues a GetRequest
 * with community "public" through SNMP.get and copies the reply's error status, error index and
 * first variable's value into a new TigerResult. The class holds only constants, so no state is
 * shared between calls and the methods can be called in any order.
 */
using System.Runtime.InteropServices;
using System.Text;
using TIGER.SNMP;

[ClassInterface(ClassInterfaceType.None)]
public class Tiger : ITiger
{
  public const string ClassId = "e20bcea9-930e-4abc-b17c-ea18ece5ef7a";
  public const string InterfaceId = "eee9146f-c7bb-4507-a7b6-ac16246198b1";
  public const string EventsId = "11e1c9e0-8261-4801-8795-20a29f3b4e68";

  public int SetActiveDataset(string sHost, int port, int iTimeout, byte iValue)
  {
    int num = 0;
    // Only one byte is passed, tagged Unsigned32, so the settable range is 0 to 255.
    byte[] bValue = new byte[1];
    bValue.SetValue((object) iValue, 0);
    // num starts at 0 and is passed by reference while the request is built, then handed to
    // SendAsync together with the request bytes.
    byte[] sSNMPRequest = SNMP.CreateSMNPRequest(SNMP_TYPE.SetRequest, "private", "1.3.6.1.4.1.27295.2.1.3.9.0", SNMP_TYPE.Unsigned32, bValue, ref num);
    // Returns whatever int SendAsync gives; no reply is parsed here.
    return SNMP.SendAsync(sHost, port, sSNMPRequest, num, iTimeout);
  }

  public int SetInputSource(string sHost, int port, int iTimeout, byte iValue)
  {
    int num = 0;
    byte[] bValue = new byte[1];
    bValue.SetValue((object) iValue, 0);
    // Same steps as SetActiveDataset, for a different OID.
    byte[] sSNMPRequest = SNMP.CreateSMNPRequest(SNMP_TYPE.SetRequest, "private", "1.3.6.1.4.1.27295.2.1.1.2.0", SNMP_TYPE.Unsigned32, bValue, ref num);
    return SNMP.SendAsync(sHost, port, sSNMPRequest, num, iTimeout);
  }

  public int SetRT(string sHost, int port, int iTimeout, string sRT)
  {
    int num = 0;
    // A null sRT throws at the Length access; the sized array is replaced at once by GetBytes,
    // whose output length follows the encoded text.
    byte[] bValue = new byte[sRT.Length];
    // Encoding.Default depends on the platform and system settings, so the bytes sent for
    // non-ASCII text can differ between machines.
    bValue = Encoding.Default.GetBytes(sRT);
    byte[] sSNMPRequest = SNMP.CreateSMNPRequest(SNMP_TYPE.SetRequest, "private", "1.3.6.1.4.1.27295.2.1.6.3.1.0", SNMP_TYPE.OctetString, bValue, ref num);
    return SNMP.SendAsync(sHost, port, sSNMPRequest, num, iTimeout);
  }

  public int SetRTPlus(string sHost, int port, int iTimeout, string sRTPlus)
  {
    int num = 0;
    byte[] bValue = new byte[sRTPlus.Length];
    bValue = Encoding.Default.GetBytes(sRTPlus);
    // Built the same way as SetRT, with the text sent as an OctetString under community "private".
    byte[] sSNMPRequest = SNMP.CreateSMNPRequest(SNMP_TYPE.SetRequest, "private", "1.3.6.1.4.1.27295.2.1.6.3.1.0", SNMP_TYPE.OctetString, bValue, ref num);
    return SNMP.SendAsync(sHost, port, sSNMPRequest, num, iTimeout);
  }

  public TigerResult GetActiveDataset(string sHost, int port, int iTimeout)
  {
    TigerResult tigerResult = new TigerResult();
    // SNMP.get performs the exchange and returns the decoded packet; its error fields are copied
    // even when no variable came back.
    SNMP_PACKET snmpPacket = SNMP.get(SNMP_TYPE.GetRequest, sHost, port, "public", "1.3.6.1.4.1.27295.2.1.3.9.0", iTimeout);
    tigerResult.ErrorStatus = snmpPacket.ErrorStatus;
    tigerResult.ErrorIndex = snmpPacket.ErrorIndex;
    // Value is assigned only when the reply holds at least one variable with non-null bytes;
    // otherwise this method leaves Value untouched, so callers should check ErrorStatus before
    // using it.
    if (snmpPacket.Variables != null && snmpPacket.Variables.Count > 0 && snmpPacket.Variables[0].Value != null)
      tigerResult.Value = snmpPacket.Variables[0].Value;
    return tigerResult;
  }

  public TigerResult GetInputSource(string sHost, int port, int iTimeout)
  {
    TigerResult tigerResult = new TigerResult();
    // Same steps as GetActiveDataset, for a different OID.
    SNMP_PACKET snmpPacket = SNMP.get(SNMP_TYPE.GetRequest, sHost, port, "public", "1.3.6.1.4.1.27295.2.1.1.2.0", iTimeout);
    tigerResult.ErrorStatus = snmpPacket.ErrorStatus;
    tigerResult.ErrorIndex = snmpPacket.ErrorIndex;
    if (snmpPacket.Variables != null && snmpPacket.Variables.Count > 0 && snmpPacket.Variables[0].Value != null)
      tigerResult.Value = snmpPacket.Variables[0].Value;
    return tigerResult;
  }

  public TigerResult GetMPXDeviation(string sHost, int port, int iTimeout)
  {
    TigerResult tigerResult = new TigerResult();
    // Same steps as GetActiveDataset, for a different OID.
    SNMP_PACKET snmpPacket = SNMP.get(SNMP_TYPE.GetRequest, sHost, port, "public", "1.3.6.1.4.1.27295.2.1.5.28.0", iTimeout);
    tigerResult.ErrorStatus = snmpPacket.ErrorStatus;
    tigerResult.ErrorIndex = snmpPacket.ErrorIndex;
    if (snmpPacket.Variables != null && snmpPacket.Variables.Count > 0 && snmpPacket.Variables[0].Value != null)
      tigerResult.Value = snmpPacket.Variables[0].Value;
    return tigerResult;
  }

  public TigerResult GetMPXStatus(string sHost, int port, int iTimeout)
  {
    TigerResult tigerResult = new TigerResult();
    // Same steps as GetActiveDataset, for a different OID.
    SNMP_PACKET snmpPacket = SNMP.get(SNMP_TYPE.GetRequest, sHost, port, "public", "1.3.6.1.4.1.27295.2.1.5.27.0", iTimeout);
    tigerResult.ErrorStatus = snmpPacket.ErrorStatus;
    tigerResult.ErrorIndex = snmpPacket.ErrorIndex;
    if (snmpPacket.Variables != null && snmpPacket.Variables.Count > 0 && snmpPacket.Variables[0].Value != null)
      tigerResult.Value = snmpPacket.Variables[0].Value;
    return tigerResult;
  }
}

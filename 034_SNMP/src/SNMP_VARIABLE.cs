/*
 * Serializable SNMP variable binding that pairs an OID, held both as text and as encoded bytes,
 * with a typed value. The three-argument constructor derives the bytes from the text through
 * ObjectIdentifier.
 */
using TelneRel.SNMP;

[System.Serializable]
public struct SNMP_VARIABLE
{
  public byte[] OID;
  public SNMP_TYPE Type;
  public byte[] Value;
  public string CommandOID;

  public SNMP_VARIABLE(string sCommandOID, byte[] bOID, SNMP_TYPE eType, byte[] bValue)
  {
    this.CommandOID = sCommandOID;
    this.OID = bOID;
    this.Type = eType;
    this.Value = bValue;
  }

  public SNMP_VARIABLE(string sCommandOID, SNMP_TYPE eType, byte[] bValue)
    : this(sCommandOID, new ObjectIdentifier(ObjectIdentifier.Convert(sCommandOID)).GetBytes(), eType, bValue)
  {
  }

  /// <summary>
  /// Type is ignored; CommandOID, OID and Value must all be empty or null for this to return true.
  /// </summary>
  public bool IsNull()
  {
    return string.IsNullOrEmpty(this.CommandOID) && this.OID == null && this.Value == null;
  }

  public static SNMP_VARIABLE Null()
  {
    return new SNMP_VARIABLE(string.Empty, (byte[]) null, SNMP_TYPE.Null, (byte[]) null);
  }
}

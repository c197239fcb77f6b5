/*
 * Serializable SNMP trap record. The shorter constructors chain down to the six-argument one and
 * fill in defaults: an empty community, specific code 0, ColdStart and a new empty variable list.
 * An empty Enterprise marks the "null" trap, which Null() builds and IsNull() detects.
 */
using System.Collections.Generic;

[System.Serializable]
public struct SNMP_TRAP
{
  public string Enterprise;
  public int Specific;
  public TRAP_GENERIC_CODE Generic;
  public uint TimeStamp;
  public string Community;
  public List<SNMP_VARIABLE> Variables;

  public SNMP_TRAP(uint uTimeSpan, string sEnterprise, int iSpecific, TRAP_GENERIC_CODE eGeneric, List<SNMP_VARIABLE> lstVariables, string sCommunity)
  {
    TimeStamp = uTimeSpan;
    Enterprise = sEnterprise;
    Specific = iSpecific;
    Generic = eGeneric;
    Variables = lstVariables;
    Community = sCommunity;
  }

  public SNMP_TRAP(uint uTimeSpan, string sEnterprise, int iSpecific, TRAP_GENERIC_CODE eGeneric, List<SNMP_VARIABLE> lstVariables)
    : this(uTimeSpan, sEnterprise, iSpecific, eGeneric, lstVariables, string.Empty)
  {
  }

  public SNMP_TRAP(uint uTimeSpan, string sEnterprise)
    : this(uTimeSpan, sEnterprise, 0, TRAP_GENERIC_CODE.ColdStart, new List<SNMP_VARIABLE>())
  {
  }

  public SNMP_TRAP(uint uTimeSpan)
    : this(uTimeSpan, string.Empty)
  {
  }

  /// <summary>
  /// Only Enterprise is checked, so a trap that has variables or a timestamp but no enterprise
  /// still counts as null, and so does default(SNMP_TRAP).
  /// </summary>
  public bool IsNull()
  {
    return string.IsNullOrEmpty(this.Enterprise);
  }

  public static SNMP_TRAP Null()
  {
    return new SNMP_TRAP(0, string.Empty, 0, TRAP_GENERIC_CODE.ColdStart, new List<SNMP_VARIABLE>());
  }
}

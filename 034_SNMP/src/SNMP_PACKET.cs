/*
 * Serializable decoded SNMP message; Tiger's getters read its error fields and its first
 * variable's value.
 */
using System.Collections.Generic;

[System.Serializable]
public struct SNMP_PACKET
{
  public SNMP_TYPE Type;
  public int AnswerLength;
  public int ErrorStatus;
  public int ErrorIndex;
  public int Version;
  public int RequestId;
  public string Community;
  public List<SNMP_VARIABLE> Variables;
  public SNMP_TRAP Trap;
}

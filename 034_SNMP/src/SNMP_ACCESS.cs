/// <summary>
/// Serializable access level with two values, read-only or read-write.
/// </summary>
[System.Serializable]
public enum SNMP_ACCESS
{
  Read,
  ReadWrite,
}

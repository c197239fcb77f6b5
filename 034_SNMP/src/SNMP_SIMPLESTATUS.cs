/// <summary>
/// Serializable three-level status, numbered by order from OK (0) to Error (2).
/// </summary>
[System.Serializable]
public enum SNMP_SIMPLESTATUS
{
  OK,
  Warning,
  Error,
}

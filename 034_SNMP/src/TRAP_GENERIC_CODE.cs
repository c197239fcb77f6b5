/// <summary>
/// Serializable generic trap codes, numbered by order from ColdStart (0) to EnterpriseSpecific (6).
/// </summary>
[System.Serializable]
public enum TRAP_GENERIC_CODE
{
  ColdStart,
  WarmStart,
  LinkDown,
  LinkUp,
  AuthenticationFailure,
  EgpNeighborLoss,
  EnterpriseSpecific,
}

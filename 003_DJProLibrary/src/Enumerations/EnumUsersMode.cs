namespace DJProLibrary.Enumerations;

/// <summary>
/// Two user modes: Simple (0) and Advanced (1).
/// </summary>
public enum EnumUsersMode
{
	Simple,
	Advanced
}
